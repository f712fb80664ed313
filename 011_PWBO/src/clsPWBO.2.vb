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
Friend Class clsPWBO
	Inherits clsPWBOInternal
#End If

End Class
