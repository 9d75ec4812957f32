<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDgv
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDgv))
        Me.dgvReader = New System.Windows.Forms.DataGridView
        Me.btnDgv = New System.Windows.Forms.Button
        Me.btnLinhaUnica = New System.Windows.Forms.Button
        Me.txtLinha = New System.Windows.Forms.TextBox
        Me.btnTotal = New System.Windows.Forms.Button
        Me.lblTotal = New System.Windows.Forms.Label
        Me.btnOperacoes = New System.Windows.Forms.Button
        CType(Me.dgvReader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvReader
        '
        Me.dgvReader.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvReader.Location = New System.Drawing.Point(12, 28)
        Me.dgvReader.Name = "dgvReader"
        Me.dgvReader.Size = New System.Drawing.Size(354, 212)
        Me.dgvReader.TabIndex = 0
        '
        'btnDgv
        '
        Me.btnDgv.Image = CType(resources.GetObject("btnDgv.Image"), System.Drawing.Image)
        Me.btnDgv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDgv.Location = New System.Drawing.Point(12, 247)
        Me.btnDgv.Name = "btnDgv"
        Me.btnDgv.Size = New System.Drawing.Size(354, 26)
        Me.btnDgv.TabIndex = 1
        Me.btnDgv.Text = "Exibir Dados da tabela Clientes"
        Me.btnDgv.UseVisualStyleBackColor = True
        '
        'btnLinhaUnica
        '
        Me.btnLinhaUnica.Image = CType(resources.GetObject("btnLinhaUnica.Image"), System.Drawing.Image)
        Me.btnLinhaUnica.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnLinhaUnica.Location = New System.Drawing.Point(382, 59)
        Me.btnLinhaUnica.Name = "btnLinhaUnica"
        Me.btnLinhaUnica.Size = New System.Drawing.Size(274, 26)
        Me.btnLinhaUnica.TabIndex = 2
        Me.btnLinhaUnica.Text = "Exibe somente uma linha de dados"
        Me.btnLinhaUnica.UseVisualStyleBackColor = True
        '
        'txtLinha
        '
        Me.txtLinha.Location = New System.Drawing.Point(382, 33)
        Me.txtLinha.Name = "txtLinha"
        Me.txtLinha.Size = New System.Drawing.Size(274, 20)
        Me.txtLinha.TabIndex = 3
        '
        'btnTotal
        '
        Me.btnTotal.Location = New System.Drawing.Point(382, 246)
        Me.btnTotal.Name = "btnTotal"
        Me.btnTotal.Size = New System.Drawing.Size(273, 26)
        Me.btnTotal.TabIndex = 4
        Me.btnTotal.Text = "Total de registros da tabela Clientes"
        Me.btnTotal.UseVisualStyleBackColor = True
        '
        'lblTotal
        '
        Me.lblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotal.Location = New System.Drawing.Point(382, 207)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(272, 39)
        Me.lblTotal.TabIndex = 5
        '
        'btnOperacoes
        '
        Me.btnOperacoes.Location = New System.Drawing.Point(436, 118)
        Me.btnOperacoes.Name = "btnOperacoes"
        Me.btnOperacoes.Size = New System.Drawing.Size(186, 73)
        Me.btnOperacoes.TabIndex = 6
        Me.btnOperacoes.Text = "Executando Operações de Inclusão, atualização e Exclusão na Tabela Clientes"
        Me.btnOperacoes.UseVisualStyleBackColor = True
        '
        'frmDgv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(666, 285)
        Me.Controls.Add(Me.btnOperacoes)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.btnTotal)
        Me.Controls.Add(Me.txtLinha)
        Me.Controls.Add(Me.btnLinhaUnica)
        Me.Controls.Add(Me.btnDgv)
        Me.Controls.Add(Me.dgvReader)
        Me.Name = "frmDgv"
        Me.Text = "Preenchendo um DataGridView com DataReader"
        CType(Me.dgvReader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvReader As System.Windows.Forms.DataGridView
    Friend WithEvents btnDgv As System.Windows.Forms.Button
    Friend WithEvents btnLinhaUnica As System.Windows.Forms.Button
    Friend WithEvents txtLinha As System.Windows.Forms.TextBox
    Friend WithEvents btnTotal As System.Windows.Forms.Button
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents btnOperacoes As System.Windows.Forms.Button

End Class
