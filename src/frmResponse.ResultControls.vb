' Declares some of the response form's menu items, labels, text box and tab page as Friend
' WithEvents fields, so other parts of this partial class can bind handlers to them with Handles
' clauses.
#Region " Imports "

Imports System.ComponentModel
Imports System.Security
Imports System.Windows.Forms
Imports System.Drawing.Printing

#End Region

Partial Public Class frmResponse
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' These fields hold Nothing until code assigns them a control.
    ''' </summary>
    Friend WithEvents mnuMCPRight As System.Windows.Forms.MenuItem
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' The designer region only groups lines; these fields stay ordinary members of frmResponse.
    ''' </summary>
    Friend WithEvents tbpCharts As System.Windows.Forms.TabPage
    Friend WithEvents lblSyncStartDate As System.Windows.Forms.Label
    Friend WithEvents lblRegStartDate As System.Windows.Forms.Label
    Friend WithEvents lblRegStart_mks As System.Windows.Forms.Label
    Friend WithEvents lblSyncStart_mks As System.Windows.Forms.Label
    Friend WithEvents lblDebug As System.Windows.Forms.Label
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPFullReg As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMCPFullSync As System.Windows.Forms.MenuItem

#End Region

End Class
