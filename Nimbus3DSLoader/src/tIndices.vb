' Groups three Short indices and a Short bVisible value, accessible only within this assembly.
Option Explicit On
Imports Nimbus3DEngine.Objects
Imports Nimbus3DEngine
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D


Friend Structure tIndices
    Public a As Short
    Public b As Short
    Public c As Short
    Public bVisible As Short
End Structure
