'Selected fields of a form

Public Class clsDataValues
    Implements System.Collections.IEnumerable
    Private mCol As Collection

    ''' <summary>
    ''' Same key rules as clsDntDataItems.Add: empty means unkeyed, and a duplicate key throws.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As clsDataValue
        Dim objNewMember As New clsDataValue

        objNewMember.Key = sKey
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        Add = objNewMember
        objNewMember = Nothing
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    Public Sub New()
        MyBase.New()
        mCol = New Collection
    End Sub
End Class

''' <summary>
''' A field on the form. DataFlag 1 marks it selected. DTop, DLeft, DWidth and DHight are in
''' millimetres; the draws multiply them by 10 to get pixels of 0.1 mm.
''' </summary>
Public Class clsDataValue
    Public Key As String
    Public DataFlag As Integer
    Public DTop As Single
    Public DLeft As Single
    Public DWidth As Single
    Public DHight As Single
End Class
