Option Strict On
Option Explicit On

Partial Public Class content_frame_rtl

End Class
