''' <summary>
''' Shows a bitmap resource with a caption drawn onto it and re-raises clicks on the picture as its
''' own Click event, with this control as sender. UpdateCtrl rebuilds the picture from the resource
''' each time and disposes the image it replaces. It then draws the caption centred in a
''' 25-pixel-high band starting 5 pixels from the top, black when enabled and light gray when
''' disabled, and sets a hand or "no" cursor to match. It runs at construction, on every Text
''' assignment and on every Enabled change. On any resize the control is set back to the bitmap's
''' size.
''' </summary>
Public Class CSimulationButton

    Private m_Text As String = "SimBtn"
    Public Event Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyInitialize()

    End Sub


    Private Sub MyInitialize()

        Me.BackColor = Color.Transparent

        UpdateCtrl()

    End Sub


    Private Sub UpdateCtrl()

        ' The old image is disposed only after the new one is in place, so the PictureBox never
        ' holds a disposed image.
        Dim oldImage As Image = Me.PictureBox1.Image
        Me.PictureBox1.Image = My.Resources.SimButton
        If oldImage IsNot Nothing Then oldImage.Dispose()

        Dim g As Graphics = Graphics.FromImage(Me.PictureBox1.Image)
        Dim fnt As New Font("Arial", 12)
        ' The band is as wide as the control, so centred alignment centres the caption
        ' horizontally across the button.
        Dim rect As New Rectangle(0, 5, Me.Width, 25)
        Dim frmt As New StringFormat
        Dim brush As SolidBrush

        frmt.Alignment = StringAlignment.Center

        If Me.Enabled = True Then
            brush = New SolidBrush(Color.Black)
        Else
            brush = New SolidBrush(Color.LightGray)
        End If

        g.DrawString(m_Text, fnt, brush, rect, frmt)

        brush.Dispose()
        frmt.Dispose()
        fnt.Dispose()
        g.Dispose()

        If Me.Enabled = True Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        Else
            Me.Cursor = System.Windows.Forms.Cursors.No
        End If

    End Sub


    <System.ComponentModel.Browsable(True)> _
    Public Property Text() As String
        Get
            Return Me.m_Text
        End Get
        Set(ByVal Value As String)
            Me.m_Text = Value

            Me.UpdateCtrl()
        End Set
    End Property


    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        RaiseEvent Click(Me, New System.EventArgs)
    End Sub

    Private Sub CSimulationButton_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        UpdateCtrl()
    End Sub

    Private Sub CSimulationButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Using bmp As Bitmap = My.Resources.SimButton
            Me.Size = bmp.Size
        End Using
    End Sub
End Class
