' Global slots for kernel, log and error-handler objects, initially Nothing.
Imports PWID

Public Module modGlobalVariables

	Public PWBO As IQuaneVelKernel
	Public PWBOLog As IQuaneVelLog
	Public PWBOError As IQuaneVelErrorHandler


End Module
