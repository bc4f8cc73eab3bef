namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    public class TeamModel : Model
    {
        /// <summary>
        /// Team record keyed by TeamId alone. It holds a name and a country code in plain fields,
        /// behind properties that do no checks.
        /// </summary>
        public override object Key => TeamId;
        private int _teamId;
        public int TeamId
        {
            get => _teamId;
            set => _teamId = value;
        }

        private string _teamName;
        public string TeamName
        {
            get => _teamName;
            set => _teamName = value;
        }
        private string _countryCode;
        public string CountryCode
        {
            get => _countryCode;
            set => _countryCode = value;
        }
    }
}
