Imports System.Windows.Forms

''' <summary>
''' Wraps the Ingranditore text control. The methods below restyle it, and callers set them before
''' placing the control on a form.
''' </summary>
Public Class ingranditorevb

    Public Property Visualizza() As String
        Set(ByVal psTesto As String)
            Ingranditore.Text = psTesto
        End Set
        Get
            Return Ingranditore.Text
        End Get
    End Property

    Sub GrandezzaCaratteri(ByVal piGrandezzaCarattere As Integer)
        ' The font is rebuilt on each call as bold Arial Narrow at the given point size.
        Ingranditore.Font = New System.Drawing.Font("Arial Narrow", piGrandezzaCarattere, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    End Sub

    Sub ColoreCaratteri(ByVal poColoreCarattere As System.Drawing.Color)
        Ingranditore.ForeColor = poColoreCarattere
    End Sub

    Sub ColoreSfondo(ByVal poColoreSfondo As System.Drawing.Color)
        Ingranditore.BackColor = poColoreSfondo
        ' The control's own background is matched too, so any area Ingranditore does not cover
        ' shows the same colour.
        Me.BackColor = poColoreSfondo
    End Sub

    Sub ColoreCursore(ByVal poColoreCursore As System.Drawing.Color)
        Ingranditore.SelectionBackColor = poColoreCursore
    End Sub

    Private Sub ingranditorevb_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        ' Spans the full width of the primary screen once its handle exists.
        Me.Width = My.Computer.Screen.Bounds.Size.Width
    End Sub

    Private Sub ingranditorevb_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps Ingranditore as tall as the control after every resize.
        Ingranditore.Height = Me.Height
    End Sub

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub Ingranditore_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ingranditore.GotFocus
        ' Passes focus on at once, so the display never holds keyboard focus and typing goes to
        ' the next control.
        SendKeys.Send("{TAB}")
    End Sub

End Class
