' Holds one shared ClsGlobal reference visible across the assembly.
Option Strict Off
Option Explicit On

Module UpgradeSupport

    ''' <summary>
    ''' Stays Nothing until assigned, so use before assignment fails.
    ''' </summary>
    Friend BrisaLinCommonclsGlobal_definst As BrisaLinCommon.ClsGlobal

End Module
