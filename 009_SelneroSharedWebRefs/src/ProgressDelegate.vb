' Callback signature for progress notifications, carrying the sender and ProgressEventArgs.
Option Explicit On
Option Strict On

Public Delegate Sub ProgressDelegate(ByVal sender As Object, ByVal e As ProgressEventArgs)
