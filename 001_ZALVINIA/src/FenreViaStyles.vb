' Keeps a named list of C1DocStyle snapshots tied to the owner's document. Add captures chosen
' parts of the document's current Style into a new entry. Apply later sets the document's Style to
' one built from a stored entry. The other members look up, rename or remove entries by position
' or key. m_owner must hold a document before Add or Apply runs.
Imports C1.C1PrintDocument
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.ComponentModel.Design

Public Class FenreViaStyles
    Inherits System.Collections.Specialized.NameObjectCollectionBase

    ''' <summary>
    ''' Values 1, 2 and 4 each select a group of properties; 7 is their sum and &amp;HFFFF sets
    ''' every low bit.
    ''' </summary>
    Enum StyleFlagsSettings
        vpsCharacter = 1
        vpsParagraph = 2
        vpsGraphics = 4
        vpsContent = 7
        vpsPage = 8
        vpsAll = &HFFFF
    End Enum

#Region "Constructors"
    Friend m_owner As FenreVia

    Public Sub New(ByVal Owner As FenreVia)
        m_owner = Owner
    End Sub

#End Region

#Region "public methods"
    Public Shadows Sub Add(ByVal Key As String, ByVal Flags As StyleFlagsSettings)
        Dim s As New C1DocStyle(Me.m_owner.Doc)
        ' Each Select compares Flags by exact value, not by bit. So 7 and &HFFFF take all three
        ' groups, while 8, or a mix such as 3, takes none and stores the style as constructed.
        Select Case Flags
            Case StyleFlagsSettings.vpsCharacter, StyleFlagsSettings.vpsContent, StyleFlagsSettings.vpsAll
                ' The font is cloned so the entry holds its own Font object, separate from the
                ' document's.
                s.Font = CType(Me.m_owner.Doc.Style.Font.Clone, Font)
                s.TextColor = Me.m_owner.Doc.Style.TextColor
        End Select
        Select Case Flags
            Case StyleFlagsSettings.vpsGraphics, StyleFlagsSettings.vpsContent, StyleFlagsSettings.vpsAll
                s.BackColor = Me.m_owner.Doc.Style.BackColor
                s.ShapeFillColor = Me.m_owner.Doc.Style.ShapeFillColor
                s.ShapeLine = Me.m_owner.Doc.Style.ShapeLine
        End Select
        Select Case Flags
            Case StyleFlagsSettings.vpsParagraph, StyleFlagsSettings.vpsContent, StyleFlagsSettings.vpsAll

                s.Spacing.Top = Me.m_owner.Doc.Style.Spacing.Top
                s.Spacing.Bottom = Me.m_owner.Doc.Style.Spacing.Bottom
                s.LineSpacing = Me.m_owner.Doc.Style.LineSpacing
                s.Spacing.Left = Me.m_owner.Doc.Style.Spacing.Left
                s.Spacing.Right = Me.m_owner.Doc.Style.Spacing.Right
                s.TextAlignHorz = Me.m_owner.Doc.Style.TextAlignHorz
                s.TextAlignVert = Me.m_owner.Doc.Style.TextAlignVert

        End Select
        MyBase.BaseAdd(Key, s)
    End Sub

    Public Shadows Sub Clear()
        MyBase.BaseClear()
    End Sub

    Public Shadows Sub Remove(ByVal index As Integer)
        If index > (Me.Count - 1) Or index < 0 Then Throw New System.ArgumentOutOfRangeException
        MyBase.BaseRemoveAt(index)
    End Sub

    Public Shadows Sub Remove(ByVal name As String)
        ' A key that is not in the collection leaves it unchanged.
        MyBase.BaseRemove(name)
    End Sub

    Public Sub Apply(ByVal index As Integer)
        ' The document receives a new C1DocStyle built from the stored entry, not the entry
        ' itself.
        Me.m_owner.Doc.Style = New C1DocStyle(Me.Item(index))
    End Sub

    Public Sub Apply(ByVal Name As String)
        Me.m_owner.Doc.Style = New C1DocStyle(Me.ItemByName(Name))
    End Sub
#End Region

#Region "public Props"
    Default Public Overloads Property Key(ByVal index As Integer) As String
        Get
            If index > (Me.Count - 1) Or index < 0 Then Throw New System.ArgumentOutOfRangeException
            Return MyBase.BaseGetKey(index)
        End Get
        Set(ByVal Value As String)
            If index > (Me.Count - 1) Or index < 0 Then Throw New System.ArgumentOutOfRangeException
            Dim s As C1DocStyle = Me.Item(index)
            ' Renaming removes the entry and adds it back, so it moves to the end: with three
            ' entries, renaming index 0 leaves it at index 2 and shifts the others down.
            MyBase.BaseRemoveAt(index)
            MyBase.BaseAdd(Value, s)
        End Set
    End Property

    Public ReadOnly Property Item(ByVal index As Integer) As C1DocStyle
        Get
            If index > (Me.Count - 1) Or index < 0 Then Throw New System.ArgumentOutOfRangeException
            Return CType(MyBase.BaseGet(index), C1DocStyle)
        End Get
    End Property

    Public ReadOnly Property ItemByName(ByVal name As String) As C1DocStyle
        Get
            ' A missing name makes BaseGet return Nothing, which is reported here as
            ' ArgumentException.
            If MyBase.BaseGet(name) Is Nothing Then Throw New System.ArgumentException
            Return CType(MyBase.BaseGet(name), C1DocStyle)
        End Get
    End Property
#End Region

End Class
