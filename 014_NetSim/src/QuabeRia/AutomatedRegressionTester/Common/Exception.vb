Namespace QuabeRia.AutomatedRegressionTester.Common

End Namespace
