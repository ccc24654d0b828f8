Partial Public Class CommandRecorder

End Class
