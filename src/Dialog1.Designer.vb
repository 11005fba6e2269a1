<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog1
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lblConfigTotal = New System.Windows.Forms.Label()
        Me.lblfirstlevel = New System.Windows.Forms.Label()
        Me.chkNiveau = New System.Windows.Forms.CheckBox()
        Me.chkPrefixe = New System.Windows.Forms.CheckBox()
        Me.chkSuppr = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(115, 144)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Lancer"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Fermer"
        '
        'lblConfigTotal
        '
        Me.lblConfigTotal.AutoSize = True
        Me.lblConfigTotal.Location = New System.Drawing.Point(3, 3)
        Me.lblConfigTotal.Name = "lblConfigTotal"
        Me.lblConfigTotal.Size = New System.Drawing.Size(156, 13)
        Me.lblConfigTotal.TabIndex = 1
        Me.lblConfigTotal.Text = "Nombre total de Configuration : "
        '
        'lblfirstlevel
        '
        Me.lblfirstlevel.AutoSize = True
        Me.lblfirstlevel.Location = New System.Drawing.Point(3, 25)
        Me.lblfirstlevel.Name = "lblfirstlevel"
        Me.lblfirstlevel.Size = New System.Drawing.Size(219, 13)
        Me.lblfirstlevel.TabIndex = 1
        Me.lblfirstlevel.Text = "Nombre de configuration de premier niveau : "
        '
        'chkNiveau
        '
        Me.chkNiveau.AutoSize = True
        Me.chkNiveau.Location = New System.Drawing.Point(6, 50)
        Me.chkNiveau.Name = "chkNiveau"
        Me.chkNiveau.Size = New System.Drawing.Size(204, 17)
        Me.chkNiveau.TabIndex = 2
        Me.chkNiveau.Text = "Séparer uniquement le premier niveau"
        Me.chkNiveau.UseVisualStyleBackColor = True
        '
        'chkPrefixe
        '
        Me.chkPrefixe.AutoSize = True
        Me.chkPrefixe.Location = New System.Drawing.Point(6, 73)
        Me.chkPrefixe.Name = "chkPrefixe"
        Me.chkPrefixe.Size = New System.Drawing.Size(188, 17)
        Me.chkPrefixe.TabIndex = 2
        Me.chkPrefixe.Text = "Ajouter le nom de fichier en prefixe"
        Me.chkPrefixe.UseVisualStyleBackColor = True
        '
        'chkSuppr
        '
        Me.chkSuppr.AutoSize = True
        Me.chkSuppr.Location = New System.Drawing.Point(6, 96)
        Me.chkSuppr.Name = "chkSuppr"
        Me.chkSuppr.Size = New System.Drawing.Size(195, 17)
        Me.chkSuppr.TabIndex = 2
        Me.chkSuppr.Text = "Supprimer les fonctions désactivées"
        Me.chkSuppr.UseVisualStyleBackColor = True
        '
        'Dialog1
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(273, 185)
        Me.Controls.Add(Me.chkSuppr)
        Me.Controls.Add(Me.chkPrefixe)
        Me.Controls.Add(Me.chkNiveau)
        Me.Controls.Add(Me.lblfirstlevel)
        Me.Controls.Add(Me.lblConfigTotal)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Separer les configurations V2.2"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lblConfigTotal As System.Windows.Forms.Label
    Friend WithEvents lblfirstlevel As System.Windows.Forms.Label
    Friend WithEvents chkNiveau As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrefixe As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuppr As System.Windows.Forms.CheckBox

End Class
