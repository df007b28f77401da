/// <summary>
/// Names four action kinds; Install has value zero, so it is the default.
/// </summary>
enum ActionType { Install, Uninstall, Rollback, Commit};
