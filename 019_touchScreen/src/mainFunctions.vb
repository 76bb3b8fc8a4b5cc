''' <summary>
''' Val2 parses text to Decimal and returns 0 whenever parsing throws, including for Nothing.
''' </summary>
Module mainFunctions
    Public Function Val2(ByVal s) As Decimal
        Try
            Return Decimal.Parse(s)
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Module
