Imports System
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft
Imports MIL = Microsoft.VisualBasic

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

End Class
