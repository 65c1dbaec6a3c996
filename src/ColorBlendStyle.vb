''' <summary>
''' Gradient direction choices: none, horizontal, vertical, or either diagonal.
''' </summary>
Friend Enum ColorBlendStyle
  None
  Horizontal
  Vertical
  BackwardDiagonal
  ForwardDiagonal
End Enum
