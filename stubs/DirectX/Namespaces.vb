' Stand-in for Managed DirectX 9: the namespaces this program calls. See README.md.
Namespace Microsoft.DirectX
End Namespace
