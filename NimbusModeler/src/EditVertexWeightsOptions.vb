''' <summary>
''' Lets the user choose a vertex-weight operation and its amount with radio buttons and one shared
''' numeric box, plus a second box for selector size. For add, set, smooth and substract the box
''' holds a weight from 0 to 1 with four decimals, labelled "Value". For Reassign it holds a whole
''' bone index from 0 to 4. The selected field records the current mode, and the radio handlers use
''' it to detect entering or leaving Reassign, keeping weightsetValue and bonesetValue so each
''' number is restored when its mode returns.
''' </summary>
Public Class EditVertexWeightsOptions
    Inherits NimbusModeler.NimbusBaseControl
    Private selected As WeightOperation = WeightOperation.set
    Private bonesetValue As Integer
    Private weightsetValue As Decimal
    Public Property EditMode() As WeightOperation
        Get
            Return selected
        End Get
        Set(ByVal Value As WeightOperation)
            ' RadioButton1 is checked before selected changes, so its handler still sees the old
            ' mode and can save the current weight.
            If Value = WeightOperation.Reassign Then
                RadioButton1.Checked = True
            End If
            selected = Value
            If Value = WeightOperation.add Then
                addvalue.Checked = True
            ElseIf Value = WeightOperation.set Then
                setvalue.Checked = True
            ElseIf Value = WeightOperation.smooth Then
                smooth.Checked = True
            ElseIf Value = WeightOperation.substract Then
                substract.Checked = True
            End If
        End Set
    End Property
    Public Property Value() As Single
        Get
            Return CSng(NumericUpDown1.Value)
        End Get
        Set(ByVal value2 As Single)
            ' Clamps the value to 0..1 before storing it, so 1.5 becomes 1 and -0.2 becomes 0.
            NumericUpDown1.Value = New Decimal(Math.Max(Math.Min(1.0F, value2), 0.0F))
        End Set
    End Property
    Private Sub smooth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs only when leaving Reassign: it restores the weight range and the saved weight in
        ' place of the bone index.
        If selected = WeightOperation.Reassign Then
            ' Zeroing first keeps the value inside both the bone range and the weight range while
            ' Maximum and Minimum change.
            NumericUpDown1.Value = 0
            NumericUpDown1.DecimalPlaces = 4
            NumericUpDown1.Maximum = 1
            NumericUpDown1.Minimum = 0
            NumericUpDown1.Value = weightsetValue
            Label1.Text = "Value"
        End If
        selected = WeightOperation.smooth
    End Sub
    Private Sub substract_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If selected = WeightOperation.Reassign Then
            NumericUpDown1.Value = 0
            NumericUpDown1.DecimalPlaces = 4
            NumericUpDown1.Maximum = 1
            NumericUpDown1.Minimum = 0
            NumericUpDown1.Value = weightsetValue
            Label1.Text = "Value"
        End If
        selected = WeightOperation.substract
    End Sub
    Private Sub setvalue_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If selected = WeightOperation.Reassign Then
            NumericUpDown1.Value = 0
            NumericUpDown1.DecimalPlaces = 4
            NumericUpDown1.Maximum = 1
            NumericUpDown1.Minimum = 0
            NumericUpDown1.Value = weightsetValue
            Label1.Text = "Value"
        End If
        selected = WeightOperation.set
    End Sub
    Private Sub addvalue_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If selected = WeightOperation.Reassign Then
            NumericUpDown1.Value = 0
            NumericUpDown1.DecimalPlaces = 4
            NumericUpDown1.Maximum = 1
            NumericUpDown1.Minimum = 0
            NumericUpDown1.Value = weightsetValue
            Label1.Text = "Value"
        End If
        selected = WeightOperation.add
    End Sub
    Public ReadOnly Property SelectorSize() As Single
        Get
            Return CSng(NumericUpDown2.Value)
        End Get
    End Property
    Private Sub EditVertexWeightsOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Parent IsNot Nothing Then
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If
        ' Wiring these handlers at Load means CheckedChanged events raised earlier do not reach
        ' them.
        AddAppropiateHandlersFix()
    End Sub
    Private Sub AddAppropiateHandlersFix()
        AddHandler addvalue.CheckedChanged, AddressOf Me.addvalue_CheckedChanged
        AddHandler setvalue.CheckedChanged, AddressOf Me.setvalue_CheckedChanged
        AddHandler substract.CheckedChanged, AddressOf Me.substract_CheckedChanged
        AddHandler smooth.CheckedChanged, AddressOf Me.smooth_CheckedChanged
    End Sub


    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' This handler runs both when the button is checked and when it is unchecked.
        If RadioButton1.Checked Then
            ' The weight is saved only when coming from a weight mode, so an already-shown bone
            ' index is not stored as a weight.
            If selected <> WeightOperation.Reassign Then weightsetValue = NumericUpDown1.Value
        Else
            ' On uncheck the box still holds the bone index, which CInt rounds to a whole number.
            bonesetValue = CInt(NumericUpDown1.Value)
        End If
        ' selected stays Reassign here even on uncheck, so the weight handlers still see Reassign
        ' and restore the weight range.
        selected = WeightOperation.Reassign
        NumericUpDown1.Value = 0
        NumericUpDown1.DecimalPlaces = 0
        NumericUpDown1.Maximum = 4
        NumericUpDown1.Minimum = 0
        NumericUpDown1.Value = bonesetValue
        Label1.Text = "Bone Index"
    End Sub
End Class
