' Outcomes of an authentication attempt, from success to stale token.
Namespace Cms
Public Enum AuthenticateResult
	NotLoggedIn
	Success
	OnHold
	ActivationPending
	ForcePasswordChange
	NoAuthority
	StaleToken
End Enum
End Namespace
