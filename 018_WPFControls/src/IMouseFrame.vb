Imports System.Windows.Media

''' <summary>
''' A control that carries a MouseFrame and hands its selection colours and link on to that frame.
''' </summary>
Public Interface IMouseFrame
    Property SelectedBackground() As Color
    Property SelectedBorderColor() As Color
    Property LinkedMouseFrame() As MouseFrame
    ReadOnly Property MouseFrame() As MouseFrame
End Interface
