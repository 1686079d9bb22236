Partial Class iListen2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents songListener As System.Windows.Forms.Timer
    Friend WithEvents menu As System.Windows.Forms.ContextMenu
    Friend WithEvents m_quit As System.Windows.Forms.MenuItem
    Friend WithEvents fade_timer As System.Windows.Forms.Timer
    Friend WithEvents notify_icon As System.Windows.Forms.NotifyIcon
    Friend WithEvents font_dialog As System.Windows.Forms.FontDialog
    Friend WithEvents m_change_font As System.Windows.Forms.MenuItem
    Friend WithEvents color_dialog As System.Windows.Forms.ColorDialog
    Friend WithEvents m_show As System.Windows.Forms.MenuItem

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(iListen2))
        Me.songListener = New System.Windows.Forms.Timer(Me.components)
        Me.menu = New System.Windows.Forms.ContextMenu
        Me.m_change_font = New System.Windows.Forms.MenuItem
        Me.m_show = New System.Windows.Forms.MenuItem
        Me.m_quit = New System.Windows.Forms.MenuItem
        Me.fade_timer = New System.Windows.Forms.Timer(Me.components)
        Me.notify_icon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.font_dialog = New System.Windows.Forms.FontDialog
        Me.color_dialog = New System.Windows.Forms.ColorDialog
        '
        'songListener
        '
        Me.songListener.Enabled = True
        '
        'menu
        '
        Me.menu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.m_change_font, Me.m_show, Me.m_quit})
        '
        'm_change_font
        '
        Me.m_change_font.Index = 0
        Me.m_change_font.Text = "Change Font"
        '
        'm_show
        '
        Me.m_show.Index = 1
        Me.m_show.Text = "Show"
        '
        'm_quit
        '
        Me.m_quit.Index = 2
        Me.m_quit.Text = "Quit"
        '
        'fade_timer
        '
        Me.fade_timer.Interval = 50
        '
        'notify_icon
        '
        Me.notify_icon.ContextMenu = Me.menu
        Me.notify_icon.Icon = CType(resources.GetObject("notify_icon.Icon"), System.Drawing.Icon)
        Me.notify_icon.Text = "iListen"
        Me.notify_icon.Visible = True
        '
        'font_dialog
        '
        Me.font_dialog.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.font_dialog.FontMustExist = True
        '
        'color_dialog
        '
        '
        'iListen2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(136, 5)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "iListen2"
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.Text = "iListen2"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Black

    End Sub

#End Region

End Class
