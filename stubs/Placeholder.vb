Namespace InTheHand.Data.Adoce
End Namespace
