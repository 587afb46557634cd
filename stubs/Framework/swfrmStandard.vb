' Stands in for the practice program's standard screen (Melralin.Solutions.swfrmStandard.swfrmStandard),
' the Form that Options and DataPortability inherit: the left-hand button strip pnlStandard with its
' Close button, the screen's DataSet and the screen id it passes to AuditInsert.

Namespace Melralin.Solutions.swfrmStandard

    Public Class swfrmStandard
        Inherits Form

        ''' <summary>The left-hand button strip; a screen's designer adds its buttons to it and sizes it.</summary>
        Protected WithEvents pnlStandard As Panel
        ''' <summary>The strip's Close button: closes the screen.</summary>
        Protected WithEvents swButtonClose As Melralin.Solutions.swWindowControls.swButtonGeneric
        ''' <summary>The screen's DataSet.</summary>
        Protected myDataset As DataSet

        ''' <summary>The screen's id, written with each audit row.</summary>
        Public Property ZScreenId As Integer

        Public Sub New()
            pnlStandard = New Panel
            swButtonClose = New Melralin.Solutions.swWindowControls.swButtonGeneric
            myDataset = New DataSet
            pnlStandard.SuspendLayout()
            CType(myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
            SuspendLayout()
            '
            'pnlStandard
            '
            pnlStandard.Controls.Add(swButtonClose)
            pnlStandard.Dock = DockStyle.Left
            pnlStandard.Location = New Point(0, 0)
            pnlStandard.Name = "pnlStandard"
            pnlStandard.Size = New Size(80, 300)
            pnlStandard.TabIndex = 0
            '
            'swButtonClose
            '
            swButtonClose.FlatStyle = FlatStyle.System
            swButtonClose.Location = New Point(8, 14)
            swButtonClose.Name = "swButtonClose"
            swButtonClose.Size = New Size(64, 64)
            swButtonClose.TabIndex = 0
            swButtonClose.Text = "Close"
            '
            'myDataset
            '
            myDataset.DataSetName = "myDataset"
            '
            'swfrmStandard
            '
            ' With this font Mono's measure of the form is 9 x 18, the AutoScaleDimensions the
            ' screens' designers set, so the designers' layout is kept as placed, unscaled.
            Font = New Font("Microsoft Sans Serif", 11.0!, FontStyle.Regular, GraphicsUnit.Point)
            AutoScaleDimensions = New SizeF(9.0!, 18.0!)
            AutoScaleMode = AutoScaleMode.Font
            ClientSize = New Size(400, 300)
            Controls.Add(pnlStandard)
            Name = "swfrmStandard"
            pnlStandard.ResumeLayout(False)
            CType(myDataset, System.ComponentModel.ISupportInitialize).EndInit()
            ResumeLayout(False)
        End Sub

        Private Sub swButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles swButtonClose.Click
            Close()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso myDataset IsNot Nothing Then
                    myDataset.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class

End Namespace
