using System.IO;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// What the controller asks of the user interface: its layout for the project file, questions
    /// for the user, and whether an object is visible to the user.
    /// </summary>
    public interface IMessenger
    {
        void ReadUI(BinaryReader stream);
        void WriteUI(BinaryWriter stream);

        bool AskQuestion(string format, params object[] args);
        int? AskMultipleChoice(string question, string[] options);
        void GetPosition(out double x, out double y);

        bool IsObjectVisible(BaseData dataItem);
        bool IsVisibleForDelete(BaseData dataItem);
    }
}
