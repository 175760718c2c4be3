' Draws combo box rows itself so that each ImageComboItem shows a small picture followed by its
' text, in its own color and optional font. The constructor turns on owner drawing, and OnDrawItem
' then paints every row. ImageComboItem holds the text, key, color, font and image, and it shrinks
' any image to a 16×16 thumbnail as soon as it is set. Items of any other type are drawn as plain
' text from ToString.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
''' <summary>
''' A ComboBox to show pictures next to the items.
''' </summary>
Public Class ImageComboBox
    Inherits ComboBox

    Public Sub New()
        ' OwnerDrawFixed makes the control call OnDrawItem for each row, with every row the same
        ' height.
        DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)

        ' Background and focus rectangle go first so the image and text are painted on top of
        ' them.
        e.DrawBackground()
        e.DrawFocusRectangle()

        ' Index is -1 when there is no item to paint, so nothing beyond the background is drawn.
        If e.Index >= 0 Then

            If TypeOf Me.Items(e.Index) Is ImageComboItem Then
                Dim ici As ImageComboItem = CType(Items(e.Index), ImageComboItem)
                If IsNothing(ici.Image) Then
                    Using textBrush As New SolidBrush(ici.ForeColor)
                        ' With no image, the text still starts 16 pixels in, the thumbnail width,
                        ' so it lines up with rows that have a picture; it uses the control's
                        ' font.
                        e.Graphics.DrawString(ici.Text, Me.Font, textBrush, e.Bounds.Left + 16, e.Bounds.Top)
                    End Using
                Else
                    e.Graphics.DrawImage(ici.Image, e.Bounds.Left, e.Bounds.Top)
                    If IsNothing(ici.Font) Then
                        Using textBrush As New SolidBrush(ici.ForeColor)
                            ' Image width is always 16 here because the Image setter stores a
                            ' 16×16 thumbnail, so the text starts at Left + 16.
                            e.Graphics.DrawString(ici.Text, Me.Font, textBrush, e.Bounds.Left + ici.Image.Size.Width, e.Bounds.Top)
                        End Using
                    Else
                        Using textBrush As New SolidBrush(ici.ForeColor)
                            e.Graphics.DrawString(ici.Text, ici.Font, textBrush, e.Bounds.Left + ici.Image.Size.Width, e.Bounds.Top)
                        End Using
                    End If
                End If
            Else
                ' Plain items use the color and font the event supplies and start at the left
                ' edge.
                Using textBrush As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(Items(e.Index).ToString, e.Font, textBrush, CSng(e.Bounds.Left), CSng(e.Bounds.Top))
                End Using
            End If

        End If
    End Sub

End Class

Public Class ImageComboItem

    Public Sub New(ByVal Text As String, ByVal Key As String, ByVal ForeColor As Drawing.Color)
        Me.Text = Text
        Me.Key = Key
        Me.ForeColor = ForeColor
    End Sub
    Public Sub New(ByVal Text As String, ByVal Key As String, ByVal ForeColor As Drawing.Color, ByVal ImageVal As System.Drawing.Image)
        Me.Text = Text
        Me.Key = Key
        Me.ForeColor = ForeColor
        Image = ImageVal
    End Sub
    Public Sub New(ByVal Text As String, ByVal Key As String, ByVal ForeColor As Drawing.Color, ByVal Font As System.Drawing.Font, ByVal ImageVal As System.Drawing.Image)
        Me.Text = Text
        Me.Key = Key
        Me.ForeColor = ForeColor
        Me.Font = Font
        Image = ImageVal
    End Sub

    Property Font As System.Drawing.Font = Nothing
    Property ForeColor As System.Drawing.Color = Drawing.Color.Black


    Property Image As System.Drawing.Image
        Set(value As System.Drawing.Image)
            imageValue = value
            If imageValue IsNot Nothing Then
                ' Every non-null image is rescaled to 16×16; a 64×32 picture becomes 16×16 and is
                ' not kept in proportion.
                imageValue = imageValue.GetThumbnailImage(16, 16, Nothing, Nothing)
            End If
        End Set
        Get
            Return imageValue
        End Get
    End Property

    Private imageValue As System.Drawing.Image = Nothing
    Private mText As String = ""
    Property Text() As String
        Set(ByVal value As String)
            mText = value
        End Set
        Get
            Return mText
        End Get
    End Property
    Private mKey As String = ""
    Property Key() As String
        Set(ByVal value As String)
            mKey = value
        End Set
        Get
            Return mKey
        End Get
    End Property

    ''' <summary>
    ''' Returning the text lets the combo box show and match the item by its Text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mText
    End Function
End Class
