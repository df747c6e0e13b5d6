' STAND-IN for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not
' to be had here: only the two members that iwiBase_Field.vb calls.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    ' A string whose Value is padded with spaces or cut to its length.
    Friend Class FixedLengthString
        Private ReadOnly m_Length As Integer
        Private m_Value As String

        Friend Sub New(ByVal length As Integer)
            m_Length = length
            Value = ""
        End Sub

        Friend Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                m_Value = Left(value & Space(m_Length), m_Length)
            End Set
        End Property
    End Class

    Friend NotInheritable Class Support
        Friend Shared Function Format(ByVal expression As Object, ByVal style As String) As String
            Return Strings.Format(expression, style)
        End Function
    End Class

End Namespace
