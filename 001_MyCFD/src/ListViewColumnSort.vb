' Defines two IComparer implementations that order ListViewItem objects by the text of the subitem
' at ColumnIndex, in the direction given by Sorting. A sort calls Compare repeatedly with pairs of
' items, and both classes read only the two cells at ColumnIndex. Every item being sorted
' therefore needs at least ColumnIndex + 1 subitems, or the SubItems lookup throws. The simple
' class compares raw strings, while the other can read cells as dates or decimals and falls back
' to case-insensitive text when parsing fails.
Imports System.Collections
Imports System.Windows.Forms
Public Class ListViewColumnSortSimple
    Implements IComparer
    Public ColumnIndex As Integer = 0
    Public Sorting As SortOrder = SortOrder.Ascending
    ''' <summary>
    ''' Chooses the "less than" result (CompareResult) and the "greater than" result (ListViewX)
    ''' from Sorting, then compares the two texts with the VB string operators under the Option
    ''' Compare setting in effect. For "a" vs "b", Ascending gives -1 and Descending gives 1. None
    ''' sets both results to 0, so every pair ties.
    ''' </summary>
    Public Overridable Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim CompareResult As Integer
        Dim ListViewX As Integer
        ' Cast the objects to be compared to ListViewItem objects.
        Dim SortVal1 As String, SortVal2 As String
        ' Get the subitem text to use in the comparison.
        SortVal1 = CType(a, ListViewItem).SubItems(ColumnIndex).Text
        SortVal2 = CType(b, ListViewItem).SubItems(ColumnIndex).Text
        ' Specify the sort order values.
        Select Case Sorting
            Case SortOrder.Ascending
                CompareResult = -1
                ListViewX = 1
            Case SortOrder.Descending
                CompareResult = 1
                ListViewX = -1
            Case SortOrder.None
                CompareResult = 0
                ListViewX = 0
        End Select

        If SortVal1 < SortVal2 Then Return CompareResult
        ' Equal texts give 0 in every direction; a pair that is neither less nor equal gets the
        ' "greater" result.
        If SortVal1 = SortVal2 Then Return 0 Else Return ListViewX
    End Function
End Class

Public Class ListViewColumnSort : Implements IComparer
    Enum TipoCompare
        Cadena
        Numero
        Fecha
    End Enum
    ''' <summary>
    ''' Defaults to Cadena, the first enum member, so an instance compares text unless Numero or
    ''' Fecha is set before sorting.
    ''' </summary>
    Public CompararPor As TipoCompare

    Public Sub New()
    End Sub
    Public Sub New(ByVal columna As Integer)
        ' Field initializers run before this body, so the "= 0" initializer declared below does
        ' not overwrite the column passed in here.
        ColumnIndex = columna
    End Sub

    Public ColumnIndex As Integer = 0
    Public Sorting As SortOrder = SortOrder.Ascending

    Public Overridable Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim CompareResult As Integer
        ' ListViewX is returned when the first value is smaller and ListViewY when it is larger.
        ' ListViewY is also the sign multiplier for every lexical comparison below.
        Dim ListViewX As Integer = -1, ListViewY As Integer = 1
        ' Returns before any cell is read, so with None even items lacking the column compare
        ' equal.
        If Sorting = SortOrder.None Then
            CompareResult = 0
            Return CompareResult
        End If
        Dim SortVal1 As String, SortVal2 As String
        ' Cast the objects to be compared to ListViewItem objects
        ' and get the subitem text to use in the comparison.
        SortVal1 = CType(a, ListViewItem).SubItems(ColumnIndex).Text
        SortVal2 = CType(b, ListViewItem).SubItems(ColumnIndex).Text
        ' Reverse the result values for a descending sort.
        If Sorting = SortOrder.Descending Then
            ListViewX = 1
            ListViewY = -1
        End If
        ' Example with Numero and Ascending: "10" vs "9" parses to 10 and 9, so ListViewY (1)
        ' places "10" after "9". The lexical branch would return a negative value and place it
        ' first.
        Select Case CompararPor
            Case TipoCompare.Fecha
                Try
                    ' Date.Parse follows the current culture, so the same text can parse
                    ' differently under other regional settings.
                    Dim Fecha1 As Date = Date.Parse(SortVal1)
                    Dim Fecha2 As Date = Date.Parse(SortVal2)
                    If Fecha1 < Fecha2 Then
                        Return ListViewX
                    ElseIf Fecha1 = Fecha2 Then
                        Return 0
                    Else
                        Return ListViewY
                    End If
                Catch
                    ' If either cell fails to parse, only that pair is compared as text ignoring
                    ' case, with the sign reversed by ListViewY for Descending. Other pairs in the
                    ' same sort may still compare as dates.
                    Return String.Compare(SortVal1, SortVal2, True) * ListViewY
                End Try

            Case TipoCompare.Numero
                Try
                    ' Decimal.Parse also uses the current culture's number format; an empty or
                    ' non-numeric cell throws and falls to the Catch below.
                    Dim Numero1 As Decimal = Decimal.Parse(SortVal1)
                    Dim Numero2 As Decimal = Decimal.Parse(SortVal2)

                    If Numero1 < Numero2 Then
                        Return ListViewX
                    ElseIf Numero1 = Numero2 Then
                        Return 0
                    Else
                        Return ListViewY
                    End If
                Catch
                    Return String.Compare(SortVal1, SortVal2, True) * ListViewY
                End Try
            ' Cadena, and any value not handled above, compares text ignoring case; multiplying by
            ' ListViewY (-1 when descending) reverses the order.
            Case Else
                ' Compare the two values lexically (ignoring case
                ' distinctions).
                Return String.Compare(SortVal1, SortVal2, True) * ListViewY
        End Select
    End Function


End Class
