Imports System.Data.SqlClient

Public Enum DeliveryType
    Calculation = -1
    Test = 0
    Newsletter = 1
    LessonLetter = 2
    ' Another version's name (028).
    All = Calculation
End Enum

Public Enum DeliveryStatus
    TestOnly = -1
    DontSend = 0
    Wait = 1
    ReadyToSend = 2
    Sent = 3
    ''' <summary>
    ''' Clicked is 5, not 4, so statuses are not consecutive and 4 is no member.
    ''' </summary>
    Clicked = 5 'mind. 1x geklickt
    IsReadyToDeliver = ReadyToSend
    vergabe = ReadyToSend
    bearbeitung = Wait
    ' Another version's name (028).
    Process = bearbeitung
End Enum

Public Enum Status
    None = -1
    Enable = 0
    Disable = 1
    ' Another version's names: a file in use on a live page, and in use only in a workflow.
    Live = Disable
    Workflowlive = Enable
End Enum
