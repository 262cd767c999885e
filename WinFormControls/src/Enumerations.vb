Public Enum ColorStyle
    Solid
    HorizontalGradient
    VerticalGradient
    ForwardDiagonalGradient
    BackwardDiagonalGradient
End Enum

''' <summary>
''' The standard button sets plus EditDeleteCancel.
''' </summary>
Public Enum MessageBoxButtonsEx
    OK
    OKCancel
    AbortRetryIgnore
    YesNoCancel
    YesNo
    RetryCancel
    EditDeleteCancel
End Enum

''' <summary>
''' Values 0 to 7 match the numbers of DialogResult, so a cast between them keeps the meaning. Edit
''' and Delete come after them. Create is the Edit answer under the name a caller uses when it
''' goes on to create or edit.
''' </summary>
Public Enum DialogResultEx
    None = 0
    OK = 1
    Cancel = 2
    Abort = 3
    Retry = 4
    Ignore = 5
    Yes = 6
    No = 7
    Edit = 8
    Delete = 9
    Create = Edit
End Enum
