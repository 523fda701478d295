Partial Class cli20040SetupWizard
    Inherits SmartIMSClientSocket.smartScreenBase

End Class
