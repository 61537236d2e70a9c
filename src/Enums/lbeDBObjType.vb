' Database object kinds 0-3; StoreProcedure and SqlCommand are other names for Proc and SqlCmds.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeDBObjType As Byte
    Table
    View
    Proc
    SqlCmds
    StoreProcedure = Proc : SqlCommand = SqlCmds
End Enum
End Namespace
