/*
 * Team member record, with a list type for it. A member's Key is a tuple of TeamId and PlayerId,
 * so two members' keys are equal only when both parts match. Each property is a plain field with
 * no checks.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class TeamMemberListModel : ModelList<TeamMemberModel>
    {
        public TeamMemberListModel()
            : base()
        { }

        public TeamMemberListModel(IEnumerable<TeamMemberModel> members) : base(members) { }
    }

    public class TeamMemberModel : Model
    {
        /// <summary>
        /// A boxed value tuple is created on each read. Its Equals compares both parts, so team 1
        /// with player "x" equals another team 1 with player "x".
        /// </summary>
        public override object Key => (TeamId, PlayerId);
        private int _teamId;
        public int TeamId
        {
            get => _teamId;
            set => _teamId = value;
        }
        private string _playerId;
        public string PlayerId
        {
            get => _playerId;
            set => _playerId = value;
        }
        private string _firstName;
        public string FirstName
        {
            get => _firstName;
            set => _firstName = value;
        }
        private string _lastName;
        public string LastName
        {
            get => _lastName;
            set => _lastName = value;
        }
        private string _countryCode;
        public string CountryCode
        {
            get => _countryCode;
            set => _countryCode = value;
        }
        private bool _captain;
        public bool Captain
        {
            get => _captain;
            set => _captain = value;
        }
    }
}
