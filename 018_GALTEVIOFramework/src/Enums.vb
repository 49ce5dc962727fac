''' <summary>
''' Task status colours, as ScheduleMgr stores them (kGREEN, kYELLOW, kRED).
''' </summary>
Public Enum TaskStatusEnum
    Green = 1
    Yellow = 2
    Red = 3
End Enum

''' <summary>
''' Project scheduling direction (kFROM_PROJECT_START, kFROM_PROJECT_END).
''' </summary>
Public Enum ScheduleDirectionEnum
    FromProjectStart = 1
    FromProjectComplete = 2
End Enum

''' <summary>
''' Task types (kSUMMARY_TASK, kTRACKING_TASK).
''' </summary>
Public Enum TaskTypeEnum
    SummaryTask = 1
    TrackingTask = 2
End Enum

''' <summary>
''' Task constraints, numbered as UtilNamedConstraint names them; 0 is As Soon As Possible (As
''' Late As Possible when scheduling from the end).
''' </summary>
Public Enum TaskConstraintEnum
    AsSoonAsPossible = 0
    MustStartOn = 1
    MustFinishOn = 2
    FinishNoEarlierThan = 3
    FinishNoLaterThan = 4
    StartNoEarlierThan = 5
    StartNoLaterThan = 6
    DurationOfProject = 7
End Enum

''' <summary>
''' Kind of purchase order (POKind): purchase, insertion, broadcast, interactive.
''' </summary>
Public Enum WOKind
    PO = 0
    IO = 1
    BO = 2
    BIO = 3
End Enum

Namespace Entities
    Public Enum eTaskStatus
        Green = TaskStatusEnum.Green
        Yellow = TaskStatusEnum.Yellow
        Red = TaskStatusEnum.Red
    End Enum
End Namespace
