' Defines two keyed collections, each wrapping a Visual Basic Collection, plus the plain record
' classes they hold and a header record. Callers build a list through Add, which creates the item,
' stamps its key and stores it. They then read items back by position or key through the default
' Item property, or walk them with For Each. Each wrapper's constructor must run first, because
' every other member uses the inner collection it creates.
Option Explicit On
Imports System.Drawing.Drawing2D
'Data

Public Class clsDntDataItems
    Implements System.Collections.IEnumerable
    Private mCol As Collection
    ''' <summary>
    ''' Returns the new item after storing it. With a non-empty key the item is stored under that
    ''' key. A key already present makes Collection.Add throw, so the item is not stored.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As clsDntDataItem
        'create a new object
        Dim objNewMember As clsDntDataItem
        objNewMember = New clsDntDataItem


        'set the properties passed into the method
        objNewMember.Key = sKey
        ' An empty key stores the item by position only, so it can be reached only by index or
        ' enumeration.
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        'return the object created
        Add = objNewMember
        objNewMember = Nothing
    End Function

    ''' <summary>
    ''' A number is a 1-based position, and a string is a key. A missing position or key raises an
    ''' error from the collection rather than returning Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As clsDntDataItem
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    ''' <summary>
    ''' Enumeration yields items in insertion order, since Add only appends.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    ''' <summary>
    ''' Accepts the same 1-based position or key as Item, and shifts later positions down by one.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Private Sub Class_Initialize_Renamed()
        mCol = New Collection
    End Sub

    ''' <summary>
    ''' Creates mCol, which Add, Item, Count and Remove all require.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mCol = Nothing
    End Sub

End Class

''' <summary>
''' Mirrors clsDntDataItems, storing clsDntEachDataItem records instead.
''' </summary>
Public Class clsDntEachDataItems
    Implements System.Collections.IEnumerable
    Private mCol As Collection
    Public Function Add(Optional ByRef sKey As String = "") As clsDntEachDataItem

        Dim objNewMember As clsDntEachDataItem
        objNewMember = New clsDntEachDataItem

        objNewMember.Key = sKey
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        Add = objNewMember
        objNewMember = Nothing
    End Function

    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As clsDntEachDataItem
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Private Sub Class_Initialize_Renamed()
        mCol = New Collection
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mCol = Nothing
    End Sub

End Class

''' <summary>
''' Key repeats the key the item was stored under when added through clsDntDataItems.Add.
''' </summary>
Public Class clsDntDataItem
    Public Key As String
    Public PenX As Single
    Public PenY As Single
    Public PenStatus As Integer
    Public PenColor As Integer
    Public KeyNo As Integer


End Class

Public Class clsDntEachDataItem
    Public Key As String
    Public PenX As Single
    Public PenY As Single
    Public PenC As Long
    Public KeyNo As Integer
End Class

''' <summary>
''' Only fields, no collection or behaviour of its own.
''' </summary>
Public Class clsDntHeaderData
    Public Key As String
    Public DecVersion As Integer
    Public DotPerInch As Integer
    Public FirmVer As Integer
    Public Hard As Integer
    Public InkID As Integer
    Public PageH As Integer
    Public PageW As Integer
    Public Reserved As Integer
    Public Rotation As Integer
    Public StartPoint As Integer
    Public Version As Integer
End Class
