Partial Class FormMDI
    Inherits System.Windows.Forms.Form

    Friend WithEvents RestoreSamplesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FreewareHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KnowledgeBaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents ScreenShotsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents Timer1 As Timer
    Friend WithEvents RequestTraceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ViewTraceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ViewErrorLogToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TileHorizontalToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TileVerticalToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ArrangeIconsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VersionHistoryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DecisionRulesToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DecisionRulesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnableFileListSlotToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DoubleClickInstructsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpPagesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PersonsMenuItem As ToolStripMenuItem
    Friend WithEvents IRAsMenuItem As ToolStripMenuItem
    Friend WithEvents ContentMenuItem As ToolStripMenuItem
    Friend WithEvents NewPlanMenuItem As ToolStripMenuItem
    Friend WithEvents LongTermMenuItem As ToolStripMenuItem
    Friend WithEvents AnnuityMenuItem As ToolStripMenuItem
    Friend WithEvents PensionMenuItem As ToolStripMenuItem
    Friend WithEvents ParameterMenuItem As ToolStripMenuItem
    Friend WithEvents BeneficiaryMenuItem As ToolStripMenuItem
    Friend WithEvents DepositMenuItem As ToolStripMenuItem
    Friend WithEvents TransferMenuItem As ToolStripMenuItem
    Friend WithEvents CostMenuItem As ToolStripMenuItem
    Friend WithEvents WithdrawalMenuItem As ToolStripMenuItem
    Friend WithEvents CostsOrWithdrawalsMenuItem As ToolStripMenuItem
    Friend WithEvents WithdrawalSequenceMenuItem As ToolStripMenuItem
    Friend WithEvents ParameterChangeMenuItem As ToolStripMenuItem
    Friend WithEvents WhatIfMenuItem As ToolStripMenuItem
    Friend WithEvents IndexingMenuItem As ToolStripMenuItem
    Friend WithEvents DragDropMenuItem As ToolStripMenuItem
    Friend WithEvents AccountCalcMenuItem As ToolStripMenuItem
    Friend WithEvents OverallCalcMenuItem As ToolStripMenuItem
End Class
