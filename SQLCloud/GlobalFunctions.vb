Namespace SQLCloud

    Public Class GlobalFunctions
        ''' <summary>The number in a value, 0 where there is none; reads "1,234.50" as the forms write it.</summary>
        Public Function Val2(ByVal s As Object) As Decimal
            Try
                Return Decimal.Parse(s)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Public Function FormatoDecimal(ByVal valor As Object) As String
            Return Val2(valor).ToString("##,##0.00")
        End Function
    End Class

End Namespace
