Option Strict On
Option Explicit On

Partial Public Class content_frame_ltr

End Class
