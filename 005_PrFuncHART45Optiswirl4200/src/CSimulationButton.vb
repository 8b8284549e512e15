''' <summary>
''' Draws a button from the SimButton resource image with its caption painted onto it, and forwards
''' clicks on the picture as its own Click event. UpdateCtrl rebuilds the image whenever the caption
''' or the enabled state changes, and the resize handler pins the control to the bitmap size.
''' </summary>
Friend Class CSimulationButton
    Inherits System.Windows.Forms.UserControl

#Region "CSimulationButton"

#Region "Variables"

    Private m_Text As String = "SimBtn"

#End Region 'Variables

#Region "Constructors / Destructor"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        MyInitialize()

    End Sub

#End Region 'Constructors / Destructor

#Region "Methods"

    Private Sub MyInitialize()

        BackColor = System.Drawing.Color.Transparent
        UpdateCtrl()

    End Sub

    ''' <summary>
    ''' Zeichnet das User-Control anhand der aktuellen Werte neu
    ''' </summary>
    Private Sub UpdateCtrl()

        ' Each access to My.Resources.SimButton returns a new bitmap, so the caption is drawn on a
        ' clean copy. The old image is disposed only after the swap, so the box never shows a
        ' disposed image.
        Dim oldImage As System.Drawing.Image = PictureBox1.Image
        PictureBox1.Image = My.Resources.SimButton
        If oldImage IsNot Nothing Then oldImage.Dispose()

        Dim g As System.Drawing.Graphics
        Dim fnt As System.Drawing.Font
        Dim brush As System.Drawing.Brush
        Dim rec As System.Drawing.Rectangle
        Dim sf As System.Drawing.StringFormat

        g = System.Drawing.Graphics.FromImage(PictureBox1.Image)
        fnt = New Font("Arial", 12)
        ' Caption band is 25 pixels high, starts 5 pixels below the top and spans the full width,
        ' with the text centered horizontally inside it.
        rec = New Rectangle(0, 5, Me.Width, 25)
        sf = New StringFormat
        sf.Alignment = StringAlignment.Center
        ' Gray text and the No cursor below together mark a disabled button.
        If Me.Enabled Then
            brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Else
            brush = New System.Drawing.SolidBrush(System.Drawing.Color.LightGray)
        End If
        g.DrawString(m_Text, fnt, brush, rec, sf)
        ' The drawing objects are released right away, while the image itself stays with
        ' PictureBox1 until the next redraw replaces it.
        g.Dispose()
        fnt.Dispose()
        brush.Dispose()
        sf.Dispose()

        If Me.Enabled Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        Else
            Me.Cursor = System.Windows.Forms.Cursors.No
        End If

    End Sub

    ''' <summary>
    ''' Setting the caption redraws immediately, and Browsable exposes it in the designer.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> _
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
            UpdateCtrl()
        End Set
    End Property

#End Region 'Methods

#Region "GUI User Controls"

    Public Event Click(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Re-raised with Me as sender, so listeners see this button rather than the inner picture box.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        RaiseEvent Click(Me, New EventArgs)

    End Sub

    Private Sub CSimulationButton_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged

        UpdateCtrl()

    End Sub

    ''' <summary>
    ''' Any resize snaps back to the bitmap size. Using disposes the temporary copy, and setting the
    ''' same size again does not resize further.
    ''' </summary>
    Private Sub CSimulationButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Using bmp As System.Drawing.Image = My.Resources.SimButton
            Me.Size = bmp.Size
        End Using

    End Sub

#End Region 'GUI User Controls

#End Region 'CSimulationButton

End Class
