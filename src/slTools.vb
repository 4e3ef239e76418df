Namespace Global.Syvoza.slTools

    Public Class cTools

        ''' <summary>
        ''' True when the text is a whole number that fits in an Integer.
        ''' </summary>
        Public Shared Function IsInteger(ByVal text As String) As Boolean
            Dim value As Integer
            Return Integer.TryParse(text, value)
        End Function

    End Class

    Public Class SyvozaMessage

        Public Shared Sub Show(ByVal text As String, ByVal caption As String)
            MessageBox.Show(text, caption)
        End Sub

    End Class

End Namespace

Namespace Global.Solsys.slTools

    ''' <summary>
    ''' Builds one record from its elements, joined by the separator.
    ''' </summary>
    Public Class cStringSeparator

        Private ReadOnly _separator As String
        Private ReadOnly _elements As New List(Of String)

        Public Sub New(ByVal separator As String)
            _separator = separator
        End Sub

        Public Sub Clean()
            _elements.Clear()
        End Sub

        Public Sub AddElement(ByVal element As String)
            _elements.Add(element)
        End Sub

        Public Sub AddElementFormat(ByVal format As String, ByVal ParamArray args() As Object)
            _elements.Add(String.Format(format, args))
        End Sub

        Public Function Build() As String
            Return String.Join(_separator, _elements)
        End Function

    End Class

End Namespace
