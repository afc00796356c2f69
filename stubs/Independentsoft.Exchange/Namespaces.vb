' Stand-in for the commercial EWS client library and the Exchange server behind it, written from this project's callers.
Namespace Independentsoft.Exchange
End Namespace
