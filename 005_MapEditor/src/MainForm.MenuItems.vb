' Holds seven MenuItem fields for the main form. Because they are declared WithEvents, Handles
' clauses bind to whatever object each field currently references, so assigning a new item moves
' those handlers to it.
Partial Public Class MainForm : Inherits Form

    ''' <summary>
    ''' None of these fields is created here, so each stays Nothing until it is assigned. Friend
    ''' makes them reachable from anywhere in the assembly.
    ''' </summary>
    Friend WithEvents FirstMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents SecondMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents ThirdMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents FourthMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents FifthMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents SixthMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents SeventhMenuItem As System.Windows.Forms.MenuItem

End Class
