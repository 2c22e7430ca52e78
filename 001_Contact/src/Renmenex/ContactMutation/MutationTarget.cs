namespace Renmenex.ContactMutation
{
    /// <summary>
    /// The form id under which an approved change request's category subscriptions are logged
    /// (the other approval pages pass 1 for the same step).
    /// </summary>
    public static class MutationTarget
    {
        public const int CAT = 1;
    }
}
