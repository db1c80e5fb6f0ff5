''' <summary>
''' Declares the contracts that widget and dialog classes implement, plus a small value structure.
''' IBPlusBase reads and writes attributes by string name as untyped Objects, and IWidget and
''' IDialog both inherit it, so either kind can be driven by attribute name alone.
''' IGenericAttributes and IDialogAttributes give the same kind of settings as typed properties, but
''' they do not inherit IBPlusBase, so a class must implement each interface it wants to expose.
''' Widget setup reports failure through the Errors enumeration rather than by exceptions.
''' </summary>
Public Interface IBPlusBase
   ' ----------------------------------------------------------------------------------------------------
   '        REALM IBPlusBase:= {  Attribute  }
   ' ----------------------------------------------------------------------------------------------------
   Default Property Attribute(ByVal name As String) As Object
   ''' <summary>
   ''' Returns the System.Type of a named attribute, so a caller can check it before casting the
   ''' Object that the default Attribute property returns.
   ''' </summary>
   ReadOnly Property AttributeType(ByVal name As String) As System.Type
   ''' <summary>
   ''' Lets a caller test a name before using Attribute; the Errors enumeration has
   ''' UndefinedWidgetAttribute for names that are not defined.
   ''' </summary>
   ReadOnly Property HasAttribute(ByVal name As String) As Boolean
End Interface 'IBPlusBase
''' <summary>
''' Adds Short identifiers, a list of property names and setup methods to the name-keyed attribute
''' access it inherits.
''' </summary>
Public Interface IWidget
   Inherits IBPlusBase

   ' ----------------------------------------------------------------------------------------------------
   '        REALM Widget:= { ID, SysID, PropertyNames }
   ' ----------------------------------------------------------------------------------------------------
   Property ID() As Short
   Property SysID() As Short
   ReadOnly Property PropertyNames() As String()

   ' ----------------------------------------------------------------------------------------------------
   '        Widget methods
   ' ----------------------------------------------------------------------------------------------------
   Function AddToParent(ByVal parent As Object) As Errors
   ''' <summary>
   ''' Returns an Errors value instead of throwing: Success is zero, and a code such as
   ''' WidgetMustHaveAParent or ParentWidgetDoesNotSupportChild reports the failure.
   ''' </summary>
   Sub Initialize()
End Interface 'IWidget

Public Interface IGenericAttributes

      ' ----------------------------------------------------------------------------------------------------
      '        REALM WidgetID:= {  Background, Border, Focus, Height, HelpFile, HelpTopic, InsideHeight
      '                            InsideWidth, RestoreScreen, StackingOrder, UserData, Version, Visible
      '                            Width, X, Y  }
      ' ----------------------------------------------------------------------------------------------------
      Property Background() As Color
      Property Border() As Boolean
      Property Focus() As Boolean
      Property Height() As Integer
      Property HelpFile() As String
      Property HelpTopic() As String
      ''' <summary>
      ''' InsideHeight and InsideWidth are read-only, unlike Height and Width, so only the
      ''' implementing class sets them.
      ''' </summary>
      ReadOnly Property InsideHeight() As Integer
      ReadOnly Property InsideWidth() As Integer
      Property RestoreScreen() As Boolean
      Property StackingOrder() As Integer
      Property UserData() As String
      ''' <summary>
      ''' Version is read-only, so callers cannot assign it.
      ''' </summary>
      ReadOnly Property Version() As String
      Property Visible() As Boolean
      Property Width() As Integer
      Property X() As Integer
      Property Y() As Integer

   End Interface 'IGenericAttributes
   Public Interface IDialogAttributes

      ' ----------------------------------------------------------------------------------------------------
      '        REALM Dialog:= {  Maximizable, Minimizable, Movable, Resizable, SystemMenu, S_SYS_MENU,
      '                          A_SYS_MENU, SystemMenuCount, SystemMenuEvent, Title }
      ' ----------------------------------------------------------------------------------------------------
      Property Maximizable() As Boolean
      Property Minimizable() As Boolean
      Property Movable() As Boolean
      Property Resizable() As Boolean
      ''' <summary>
      ''' SystemMenu and A_SYS_MENU are string arrays, while S_SYS_MENU holds a single string.
      ''' </summary>
      Property SystemMenu() As String()
      Property S_SYS_MENU() As String
      Property A_SYS_MENU() As String()
      ''' <summary>
      ''' SystemMenuCount and SystemMenuEvent are read-only, so their values come only from the
      ''' implementing dialog.
      ''' </summary>
      ReadOnly Property SystemMenuCount() As Integer
      ReadOnly Property SystemMenuEvent() As Integer
      Property Title() As String

   End Interface 'IDialogAttributes
   ''' <summary>
   ''' Inherits only IBPlusBase, not IWidget or IDialogAttributes, so a dialog class must implement
   ''' those separately to offer them.
   ''' </summary>
   Public Interface IDialog
      Inherits IBPlusBase

      ' ----------------------------------------------------------------------------------------------------
      '        REALM DialogID:= {  DialogButtons, DefaultButton, DefaultButtons }
      ' ----------------------------------------------------------------------------------------------------
      Property DialogButtons() As String()
      ''' <summary>
      ''' DefaultButton is an Integer, while DialogButtons and DefaultButtons are string arrays, and
      ''' DefaultButtons cannot be assigned.
      ''' </summary>
      Property DefaultButton() As Integer
      ReadOnly Property DefaultButtons() As String()

      ' ----------------------------------------------------------------------------------------------------
      '        Dialog Methods
      ' ----------------------------------------------------------------------------------------------------
      Sub FinalizeLayout()
   End Interface 'IDialog

   ' ----------------------------------------------------------------------------------------------------
   '        VARIABLE struct_ID :=  STRUCTURE
   '                                  t                :   Type
   '                                  n                :   Integer
   '                                  a                :   Array Of Integer
   '                               END VARIABLE
   ' ----------------------------------------------------------------------------------------------------
   Public Structure IntegerOrIntegerArray
      ''' <summary>
      ''' The structure is a value type, so assigning it copies t and n, but the copy's a still
      ''' refers to the same array as the original.
      ''' </summary>
      Public t As Type
      Public n As Integer
      Public a() As Integer
   End Structure
