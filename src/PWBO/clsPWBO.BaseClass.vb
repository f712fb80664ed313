Option Strict On
Option Explicit On 

Imports PWID
Imports PWUtil
Imports System.Runtime.InteropServices

#If MAC = 1 Then
<ComVisible(False)> _
Friend Class clsPWBO
    Inherits clsPWBOExtern
#Else
' The kernel itself is declared in clsPWBO.vb; outside the MAC build this part adds nothing.
Partial Public Class clsPWBO
	Inherits clsPACTwareAction
#End If

End Class
