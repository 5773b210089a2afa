' Plain data holders: line items with decimal amounts and an optional due date, an item list,
' nested string-keyed maps of doubles with a key list, and a selection flag pair.
Imports o5Z9Bj
Imports System.Runtime.InteropServices

Namespace Global.DataModels
Friend NotInheritable Class ModelTypes
    Friend NotInheritable Class Records
        Friend NotInheritable Class LineItem
            Friend Description As String
            ''' <summary>
            ''' Nothing here derives Total from Quantity and Price, so callers must keep it
            ''' consistent.
            ''' </summary>
            Friend Quantity, Price, Total As Decimal
            Friend DueDate As DateTime?
        End Class
        Friend NotInheritable Class ItemList
            Friend Items As List(Of Object)
        End Class
        Friend NotInheritable Class GroupedValues
            Friend Values As Dictionary(Of String, Dictionary(Of String, Double))
            Friend Tag As Object
            Friend Keys As List(Of String)
        End Class
    End Class
    ''' <summary>
    ''' Auto layout lets the runtime reorder fields, so this structure cannot be marshaled to
    ''' unmanaged code.
    ''' </summary>
    <StructLayout(LayoutKind.Auto)>
    Friend Structure SelectionState
        Friend Names As List(Of String)
        Friend Selected, Applied As Boolean
    End Structure
End Class
End Namespace
