''' <summary>
''' Exposes a NumericUpDown control's value and its bounds as Double properties, converting to and
''' from the control's Decimal type on every get and set.
''' </summary>
Public Class ValueEntry

    Public Property Value() As Double
        Get
            Return NumericUpDown1.Value
        End Get
        Set(ByVal Value As Double)
            ' The control rejects a value outside MinValue to MaxValue, so set the bounds before
            ' the value.
            NumericUpDown1.Value = Value
        End Set
    End Property

    Public Property MaxValue() As Double
        Get
            Return NumericUpDown1.Maximum
        End Get
        Set(ByVal Value As Double)
            NumericUpDown1.Maximum = Value
        End Set
    End Property

    Public Property MinValue() As Double
        Get
            Return NumericUpDown1.Minimum
        End Get
        Set(ByVal Value As Double)
            NumericUpDown1.Minimum = Value
        End Set
    End Property

End Class
