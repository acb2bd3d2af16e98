Option Strict On
Option Explicit On

Partial Public MustInherit Class CRTDtmInterface

    ''' <summary>
    ''' The FDT states of a DTM. The order follows the FDT state machine, so the online states
    ''' lie between Configured and Destroyed.
    ''' </summary>
    Public Enum RTDtmFdtState
        dfsUp
        dfsNewCreated
        dfsExistingCreated
        dfsNewEnabled
        dfsRunning
        dfsConfigured
        dfsCommunicationSet
        dfsGoingOnline
        dfsOnline
        dfsGoingOffline
        dfsDestroyed
        dfsZombie
    End Enum

    ''' <summary>
    ''' Events passed to DtmEvent. Up- and download finished carry the success as parameter.
    ''' </summary>
    Public Enum RTDtmEventType
        FdtStateChanged
        FdtLock
        FdtUnlock
        DtmLanguageChanged
        CommStateChanged
        GuiLock
        GuiUnlock
        GuiLanguageChanged
        GuiCloseAll
        GuiValidateData
        GuiUpdateAll
        ReversableParamUpdateStart
        ReversableParamUpdateEnd
        UploadFinished
        DownloadFinished
    End Enum

    ''' <summary>
    ''' Operations that a derived DTM may prohibit through ProhibitKeyOperation.
    ''' </summary>
    Public Enum RTKeyOperation
        LoadData
        SaveData
        TransitionToConfigured
        GetParameters
        SetParameters
        UploadRequest
        DownloadRequest
        CompareDataSet
        GetDocumentation
        SingleDataRead
        SingleDataWrite
    End Enum

End Class
