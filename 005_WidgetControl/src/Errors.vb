''' <summary>
''' Backed by Short, so every code must fit in -32768 to 32767.
''' </summary>
Public Enum Errors As Short

   ''' <summary>
   ''' Zero means no error, so callers can compare a returned code against Success alone.
   ''' </summary>
   Success = 0
   MemoryOverflow = 2
   ''' <summary>
   ''' Values are the runtime's numbered error codes, so renumbering a member changes the code
   ''' reported.
   ''' </summary>
   StringTypeRequired = 10             ' BPlus error 10
   NumericTypeRequired = 11            ' BPlus error 11
   LogOfNonPositiveNumber = 28         ' BPlus error 28 (Log of a non-positive number)
   FileOrPathNotFound = 56             ' BPlus error 56
   ImproperFileType = 58               ' BPlus error 58
   EndOfFile = 59                      ' BPlus error 59
   EndOfRecord = 60                    ' BPlus error 60
   IOOperationNotAllowed = 170         ' BPlus error 170
   UndefinedIOPathName = 177           ' BPlus error 177
   StructuresImproperlyMatched = 347   ' BPlus error 347
   CannotLoadObjectFile = 553          ' Cannot load object file
   ObjectFileNotAWidget = 554          ' Not a BPlus object file
   UndefinedWidget = 557               ' Undefined widget
   UndefinedWidgetAttribute = 558      ' Undefined widget attribute
   WrongParamterType = 559             ' Wrong parameter type
   MenuNotAllowedInChildWidget = 560   ' Menu not allowed in child widget
   WidgetMustHaveAParent = 561         ' Widget must be given a parent
   ParentWidgetDoesNotSupportChild = 562  ' Parent does not support this kind of child
   SetNotAllowed = 563                 ' BPlus error 563 (Set not allowed)
   ReturnNotAllowed = 564              ' BPlus error 564 (Return not allowed)
   ValueOutOfRange = 565               ' BPlus error 565 (Value is out of range)
   InvalidValue = 566                  ' BPlus error 566 (Value is invalid)
   ToFewElementsInArray = 567          ' BPlus error 567 (Too few elements in array)
   InvalidFont = 569                   ' BPlus error 569 (Invalid font)
   UndefinedDialogType = 570           ' BPlus error 570 (Undefined dialog type)
   WidgetHasNoEvents = 571             ' BPlus error 571 (Widget has no event(s))
   UndefinedWidgetEvent = 572          ' BPlus error 572 (Undefined widget event)
   AttributeNotAvailableToChild = 573  ' BPlus error 573 (Attribute not available for this widget)
   AttributeNotAvailableToLevelZ = 574 ' BPlus error 574 (Attribute not available to a widget at level Z)
   UpperBoundNotGreaterThanLower = 704 ' BPlus error 704 (Upper bound is not greater than the Lower bound)
   UnsupportedNumberOfParameters = 1109 ' BPlus error 1109 (Unsupported number of parameters)
   StackOverflow = 2000                ' BPlus error 2000 (Stack overflow)
   HelpNotFound = 2002                 ' BPlus error 2002 (No help available)
   SearchFailure = 32764               ' Search string not found (the library's own code; no BPlus number has this meaning)
   ''' <summary>
   ''' Highest value here, still below the Short limit of 32767.
   ''' </summary>
   BPlusAlreadyLoaded = 32765

End Enum
