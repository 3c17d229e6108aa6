/*
 * Holds a validation message whose values cannot change after construction and compares it by
 * value.
 */
using System;
using GARSARIX.Contracts;

namespace GARSARIX.Project
{
    /// <summary>
    /// One validation message; two messages are equal when ID, type and text agree.
    /// </summary>
    [Serializable]
    public class ValidationMessage : IValidationMessage
    {
        public ValidationMessage(EValidationMessageID id, EValidationMessageType type, string message)
        {
            ID = (int)id;
            Type = type;
            Message = message;
        }

        public int ID { get; private set; }

        public EValidationMessageType Type { get; private set; }

        public string Message { get; private set; }

        public override bool Equals(object obj)
        {
            var other = obj as IValidationMessage;
            // Any IValidationMessage with the same ID, type and text counts as equal, not only
            // this class.
            return other != null && ID == other.ID && Type == other.Type && Message == other.Message;
        }

        public override int GetHashCode()
        {
            // A null message hashes like an empty one, so GetHashCode does not throw.
            return ID ^ (int)Type ^ (Message ?? string.Empty).GetHashCode();
        }
    }
}
