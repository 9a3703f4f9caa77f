// Stands in for ISecurity of the maker's Basler.DeviceLibrary: a device port's access levels (the value
// the device reports for its port-access key; a higher value grants more) and a user's log-on details.
namespace Basler.DeviceLibrary
{
    public interface ISecurity
    {
        public enum AccessLevels { NoAccess = 0, Administrator = 4, AdministratorAccess = Administrator }

        public class UserInformation
        {
            public string Username { get; set; }
            public string Password { get; set; }
        }
    }
}
