' Stand-in for WindowsMediaLib (a Windows Media encoder): see README.md.
Namespace WindowsMediaLib
End Namespace
