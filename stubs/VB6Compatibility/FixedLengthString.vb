' Stand-in for the Visual Basic 6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6):
' FixedLengthString, a string that always holds exactly its fixed number of characters.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class FixedLengthString

        Private ReadOnly mLength As Integer
        Private mValue As String

        Public Sub New(ByVal MaxChars As Integer)
            mLength = MaxChars
            mValue = New String(" "c, MaxChars)
        End Sub

        ' Assigned text is padded with spaces or cut to the fixed length.
        Public Property Value As String
            Get
                Return mValue
            End Get
            Set(ByVal NewValue As String)
                If NewValue Is Nothing Then NewValue = ""
                If NewValue.Length >= mLength Then
                    mValue = NewValue.Substring(0, mLength)
                Else
                    mValue = NewValue.PadRight(mLength)
                End If
            End Set
        End Property

    End Class

End Namespace
