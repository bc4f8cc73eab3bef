/*
 * Holds one session: its guid, which is also its Key, the event guid, name, date, file details,
 * session-wide settings and sections. GetSectionLetters and GetSectionsPerScoringGroup are lazy
 * views over Sections, read only when enumerated.
 */
using BellaLin.Framework.Net5.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

public class SessionModel : Model
{
    public SessionModel(Guid guid, string? name) : this(guid.ToUpperCaseUndashedString(), name)
    {
        // Only this constructor creates SettingsForAllSections; the other two leave it null.
        this.SettingsForAllSections = new Dictionary<string, string>();
    }
    public SessionModel(string? guid, string? name) : this()
    {
        SessionGuid = guid;
        Name = name;
    }

    public SessionModel()
    {
        Sections = new SectionListModel();
        FullFilename = "";
    }

    public override object Key { get { return SessionGuid; } }

    private string _sessionGuid;
    public string SessionGuid
    {
        get { return _sessionGuid; }
        // Null is stored as an empty string; EventGuid does the same.
        set { _sessionGuid = value ?? string.Empty; }
    }

    private string _eventGuid;
    public string EventGuid
    {
        get { return _eventGuid; }
        set { _eventGuid = value ?? string.Empty; }
    }

    private string? _name;
    public string? Name
    {
        get { return _name; }
        set { _name = value; }
    }

    private DateTime _eventDate;
    public DateTime EventDate
    {
        get { return _eventDate; }
        // Dates earlier than EventModel.MinEventDate are raised to it, so the stored date is never
        // earlier than that minimum.
        set { value = (value < EventModel.MinEventDate ? EventModel.MinEventDate : value); _eventDate = value; }
    }

    public Dictionary<string, string> SettingsForAllSections { get; set; }

    public SectionListModel Sections { get; set; }

    public bool ShowInApp { get; set; }

    public string? FullFilename { get; set; }

    public DateTime LastOpened { get; set; }

    public IEnumerable<string> GetSectionLetters()
    {
        foreach (var section in Sections)
        {
            yield return section.SectionLetterId;
        }
    }

    public IEnumerable<(int scoringGroupId, IEnumerable<SectionModel> sections)> GetSectionsPerScoringGroup()
    {
          // Groups come out in the order each scoring group id first appears in Sections.
          var groups = this.Sections.GroupBy(section => section.ScoringGroupId);
          foreach (var group in groups)
        {
            yield return (group.Key, group);
        }
    }

}
