namespace Telerik
.WinForms.Documents.Model
{
    /// <summary>
    /// Provides user information used in permisson ranges editing.
    /// </summary>
    public class UserInfo
    {
        /// <summary>
        /// Gets group to which the user belongs.
        /// </summary>
        public string Group { get; private set; }

        /// <summary>
        /// Gets full name of the user.
        /// </summary>
        public string RealName { get; private set; }

        /// <summary>
        /// Gets login name of the user.
        /// </summary>
        public string Username { get; private set; }

        /// <summary>
        /// Gets email of the user.
        /// </summary>
        public string Email { get; private set; }

        /// <summary>
        /// Initializes a new instance of the UserInfo class with the specified group, full name of the user, login name and email.
        /// </summary>
        /// <param name="group">Group to which the user belongs.</param>
        /// <param name="realName">Full name of the user.</param>
        /// <param name="username">Login name of the user.</param>
        /// <param name="email">Email of the user.</param>
        public UserInfo(string group, string realName, string username, string email)
        {
            this
.Group = group;
            this
.RealName = realName;
            this
.Username = username;
            this
.Email = email;
        }

        /// <summary>
        /// Two instances are equal when all four strings match by ordinal comparison. Null strings
        /// compare equal to null.
        /// </summary>
        public override bool Equals(object obj)
        {
            UserInfo userInfo = obj as UserInfo;

            if (userInfo == null)
            {
                return false;
            }

            if (Group == userInfo.Group && RealName == userInfo.RealName && Username == userInfo.Username && Email == userInfo.Email)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Hashes the same four fields that Equals compares, so equal instances give equal hashes.
        /// Both methods must be changed together.
        /// </summary>
        public override int GetHashCode()
        {
            return TelerikHelper.GetCombinedHashCode(Group, RealName, Username, Email);
        }
    }
}
