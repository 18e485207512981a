Partial Class FrmPrincipale
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

    'REMARQUE : la déclaration de la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer

    'La méthode Dispose remplace la méthode Dispose de la classe de base pour nettoyer la liste des composants.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmPrincipale))
        ListBox1 = New System.Windows.Forms.ListBox()
        Timer1 = New System.Windows.Forms.Timer(components)
        Me.SuspendLayout()
        '
        'ListBox1
        '
        ListBox1.Dock = System.Windows.Forms.DockStyle.Top
        ListBox1.Items.AddRange(New Object() {"Attente de la fermeture du module TurboUpdate"})
        ListBox1.Location = New System.Drawing.Point(0, 0)
        ListBox1.Name = "ListBox1"
        ListBox1.Size = New System.Drawing.Size(290, 69)
        ListBox1.TabIndex = 1
        '
        'Timer1
        '
        Timer1.Enabled = True
        Timer1.Interval = 1000
        '
        'FrmPrincipale
        '
        AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        ClientSize = New System.Drawing.Size(290, 64)
        Controls.Add(ListBox1)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FrmPrincipale"
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = "Mise à Jour de TurboUpdate"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
