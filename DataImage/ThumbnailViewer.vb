''' <summary>
''' A scrolling set of thumbnails, each a DataImage in thumbnail mode whose Tag holds "KEY:" and
''' the key given to AddThumbnail. Thumbnails are laid out in rows of ThumbnailSize squares; the
''' selected one is emphasised.
''' </summary>
Public Class ThumbnailViewer
    Inherits System.Windows.Forms.UserControl

    Public Event ThumbnailClicked(ByVal sender As ThumbnailViewer, ByVal e As TNVClickEventArgs)

    Private Const mci_Gap As Integer = 4
    Private mi_ThumbnailSize As Integer = 100
    Private me_Thumbnails As New ArrayList
    Private me_Selected As DataImage = Nothing
    Private me_MouseDown As Point

    Public Sub AddThumbnail(ByVal s_Key As String, ByVal s_Thumbnail As String, ByVal i_RotationAngle As Integer)
        Dim l_DI As New DataImage

        l_DI.Thumbnail = True
        l_DI.Size = New Size(mi_ThumbnailSize + 4, mi_ThumbnailSize + 4)
        l_DI.Tag = "KEY:" & s_Key
        l_DI.SetDataBytes(s_Thumbnail)
        ' Setting the angle draws the thumbnail, even at 0.
        l_DI.RotationAngle = i_RotationAngle
        AddHandler l_DI.Click, AddressOf p_ThumbnailClick
        AddHandler l_DI.MouseDown, AddressOf p_ThumbnailMouseDown
        me_Thumbnails.Add(l_DI)
        Me.Controls.Add(l_DI)
        p_Arrange()
    End Sub

    Public Sub Clear()
        Dim l_DI As DataImage

        me_Selected = Nothing
        For Each l_DI In me_Thumbnails
            Me.Controls.Remove(l_DI)
            l_DI.Dispose()
        Next
        me_Thumbnails.Clear()
        Me.AutoScrollPosition = New Point(0, 0)
    End Sub

    Public Sub EnsureVisible(ByVal i_Index As Integer)
        If i_Index >= 0 And i_Index < me_Thumbnails.Count Then
            Me.ScrollControlIntoView(CType(me_Thumbnails(i_Index), DataImage))
        End If
    End Sub

    Public Sub RemoveThumbnail(ByVal i_Index As Integer)
        Dim l_DI As DataImage

        If i_Index < 0 Or i_Index >= me_Thumbnails.Count Then Return
        l_DI = CType(me_Thumbnails(i_Index), DataImage)
        If l_DI Is me_Selected Then me_Selected = Nothing
        me_Thumbnails.RemoveAt(i_Index)
        Me.Controls.Remove(l_DI)
        l_DI.Dispose()
        p_Arrange()
    End Sub

    ''' <summary>
    ''' Moves thumbnail i_Index by i_Offset places, e.g. 3 with -1 moves it to 2; it stays selected
    ''' if it was.
    ''' </summary>
    Public Sub Reposition(ByVal i_Index As Integer, ByVal i_Offset As Integer)
        Dim l_DI As DataImage

        If i_Index < 0 Or i_Index >= me_Thumbnails.Count Then Return
        If i_Index + i_Offset < 0 Or i_Index + i_Offset >= me_Thumbnails.Count Then Return
        l_DI = CType(me_Thumbnails(i_Index), DataImage)
        me_Thumbnails.RemoveAt(i_Index)
        me_Thumbnails.Insert(i_Index + i_Offset, l_DI)
        p_Arrange()
    End Sub

    Public ReadOnly Property ImageCount() As Integer
        Get
            Return me_Thumbnails.Count
        End Get
    End Property

    ''' <summary>
    ''' The drawn thumbnail, or Nothing when its data gave no picture.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Image(ByVal i_Index As Integer) As Image
        Get
            Return CType(me_Thumbnails(i_Index), DataImage).Image
        End Get
    End Property

    Public Property SelectedIndex() As Integer
        Get
            Return me_Thumbnails.IndexOf(me_Selected)
        End Get
        Set(ByVal Value As Integer)
            If Not me_Selected Is Nothing Then me_Selected.Emphasise = False
            If Value >= 0 And Value < me_Thumbnails.Count Then
                me_Selected = CType(me_Thumbnails(Value), DataImage)
                me_Selected.Emphasise = True
            Else
                me_Selected = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' The side in pixels of each thumbnail's picture, for thumbnails added after it is set.
    ''' </summary>
    Public Property ThumbnailSize() As Integer
        Get
            Return mi_ThumbnailSize
        End Get
        Set(ByVal Value As Integer)
            mi_ThumbnailSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Places the thumbnails in list order, left to right in as many columns as the width holds.
    ''' </summary>
    Private Sub p_Arrange()
        Dim i_Idx, i_Columns, i_Cell As Integer

        i_Cell = mi_ThumbnailSize + 4 + mci_Gap
        i_Columns = Math.Max(1, (Me.ClientSize.Width - mci_Gap) \ i_Cell)
        For i_Idx = 0 To me_Thumbnails.Count - 1
            CType(me_Thumbnails(i_Idx), DataImage).Location = New Point(mci_Gap + (i_Idx Mod i_Columns) * i_Cell + Me.AutoScrollPosition.X, _
                                                                    mci_Gap + (i_Idx \ i_Columns) * i_Cell + Me.AutoScrollPosition.Y)
        Next
    End Sub

    Private Sub ThumbnailViewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        p_Arrange()
    End Sub

    Private Sub p_ThumbnailMouseDown(ByVal sender As DataImage, ByVal e As MouseEventArgs)
        ' The point is kept in this control's coordinates for the Click that follows.
        me_MouseDown = Me.PointToClient(sender.picDI.PointToScreen(New Point(e.X, e.Y)))
    End Sub

    Private Sub p_ThumbnailClick(ByVal sender As DataImage, ByVal e As DataImage.DIClickEventArgs)
        Dim i_Index As Integer = me_Thumbnails.IndexOf(sender)

        Me.SelectedIndex = i_Index
        RaiseEvent ThumbnailClicked(Me, New TNVClickEventArgs(i_Index, e.ID, e.Button, me_MouseDown.X, me_MouseDown.Y))
    End Sub

    Public Class TNVClickEventArgs
        Inherits EventArgs

        Public Index As Integer
        Public Key As String
        Public Button As MouseButtons
        ''' <summary>
        ''' Where the mouse went down, in the viewer's coordinates.
        ''' </summary>
        Public X As Integer
        Public Y As Integer

        Public Sub New(ByVal Index As Integer, ByVal Key As String, ByVal Button As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
            Me.Index = Index
            Me.Key = Key
            Me.Button = Button
            Me.X = X
            Me.Y = Y
        End Sub
    End Class

End Class
