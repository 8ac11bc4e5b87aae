' Declares the frmResponse form's fields for a results area: two data columns, a grid text column,
' tab pages and a tab control, four panel groups numbered 0 to 3, two buttons and a set of menu
' items. Each panel group holds the same kinds of controls: channel and scale combo boxes, a color
' button, a dot check box, an average label, and X and Y grid panels. Every field is declared
' WithEvents, so event handlers in the class can bind to them through Handles clauses.
#Region "frmResponse class"
Partial Public Class frmResponse
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Because these are WithEvents, assigning a different DataColumn to the field moves any
    ''' Handles binding to the new object and detaches it from the old one.
    ''' </summary>
    Friend WithEvents clnFrequencyDetection As System.Data.DataColumn
    Friend WithEvents DataColumn1 As System.Data.DataColumn
    Friend WithEvents DataGridTextBoxColumn9 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tbpResults As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Groups 3, 2, 1 and 0 use the same member set and differ only in the digit suffix. A control
    ''' added to one group needs matching fields in the other three to keep the pattern.
    ''' </summary>
    Friend WithEvents pnl3 As System.Windows.Forms.Panel
    Friend WithEvents lblAverage3 As System.Windows.Forms.Label
    Friend WithEvents chbDot3 As System.Windows.Forms.CheckBox
    Friend WithEvents btnColor3 As System.Windows.Forms.Button
    Friend WithEvents pnlF3 As System.Windows.Forms.Panel
    Friend WithEvents cmbScale3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbChannel3 As System.Windows.Forms.ComboBox
    Friend WithEvents pnlGridY3 As System.Windows.Forms.Panel
    Friend WithEvents pnlGridX3 As System.Windows.Forms.Panel
    Friend WithEvents lblChannel3 As System.Windows.Forms.Label
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
    Friend WithEvents lblAverage2 As System.Windows.Forms.Label
    Friend WithEvents chbDot2 As System.Windows.Forms.CheckBox
    Friend WithEvents btnColor2 As System.Windows.Forms.Button
    Friend WithEvents pnlF2 As System.Windows.Forms.Panel
    Friend WithEvents cmbScale2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbChannel2 As System.Windows.Forms.ComboBox
    Friend WithEvents pnlGridY2 As System.Windows.Forms.Panel
    Friend WithEvents pnlGridX2 As System.Windows.Forms.Panel
    Friend WithEvents lblChannel2 As System.Windows.Forms.Label
    Friend WithEvents pnl1 As System.Windows.Forms.Panel
    Friend WithEvents lblAverage1 As System.Windows.Forms.Label
    Friend WithEvents chbDot1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnColor1 As System.Windows.Forms.Button
    Friend WithEvents pnlF1 As System.Windows.Forms.Panel
    Friend WithEvents cmbScale1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbChannel1 As System.Windows.Forms.ComboBox
    Friend WithEvents pnlGridY1 As System.Windows.Forms.Panel
    Friend WithEvents pnlGridX1 As System.Windows.Forms.Panel
    Friend WithEvents lblChannel1 As System.Windows.Forms.Label
    Friend WithEvents pnl0 As System.Windows.Forms.Panel
    Friend WithEvents lblAverage0 As System.Windows.Forms.Label
    Friend WithEvents chbDot0 As System.Windows.Forms.CheckBox
    Friend WithEvents btnColor0 As System.Windows.Forms.Button
    Friend WithEvents pnlF0 As System.Windows.Forms.Panel
    Friend WithEvents cmbScale0 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbChannel0 As System.Windows.Forms.ComboBox
    Friend WithEvents pnlGridY0 As System.Windows.Forms.Panel
    Friend WithEvents pnlGridX0 As System.Windows.Forms.Panel
    Friend WithEvents lblChannel0 As System.Windows.Forms.Label
    ''' <summary>
    ''' The tab control and the two tab pages above are separate fields, and nothing declared here
    ''' places either page inside the control.
    ''' </summary>
    Friend WithEvents tabResults As System.Windows.Forms.TabControl
    Friend WithEvents btnNewChartTabPage As System.Windows.Forms.Button
    Friend WithEvents btnDeleteChartTabPage As System.Windows.Forms.Button
    ''' <summary>
    ''' mnuMCP is declared together with seven other MenuItem fields, and each of them can carry its
    ''' own Click handler through a Handles clause.
    ''' </summary>
    Friend WithEvents mnuMCP As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPRemove As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPRename As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPLeft As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPTop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPBottom As System.Windows.Forms.MenuItem
#End Region

End Class
#End Region
