/*
 * ClassValidationResult adds a typed Error code to the DataAnnotations ValidationResult. A
 * ClassValidator subclass checks Instance within a ValidationScope in Validate and reports its
 * findings through AddError and AddWarning. The caller then reads those findings from the two
 * lists. The base class never clears the lists, so a second Validate call adds to the earlier
 * results unless the subclass clears them.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;

namespace BellaLin.Framework.Net5.Validation
{
    public enum ValidationScope { Direct, Seatings, WithoutWaittables, CrossMovement }

    public class ClassValidationResult<TError> : ValidationResult
    {
        public ClassValidationResult(string message, TError error) : base(message)
        {
            Error = error;
        }

        public ClassValidationResult(string message, IEnumerable<string> propertyNames, TError error) : base(message, propertyNames)
        {
            Error = error;
        }

        public TError Error { get; }
    }

    /// <summary>
    /// Checks one instance; Validate fills Errors and Warnings.
    /// </summary>
    public abstract class ClassValidator<TInstance, TError, TResult> where TResult : ClassValidationResult<TError>
    {
        /// <summary>
        /// The field is static in a generic class, so each closed validator type gets its own copy,
        /// each fetched with the name "Validation".
        /// </summary>
        protected static ILoggingService Logger = LoggingProvider.GetLogger("Validation");

        protected ClassValidator(TInstance instance, ValidationScope scope)
        {
            Instance = instance;
            Scope = scope;
        }

        public TInstance Instance { get; }
        public ValidationScope Scope { get; }
        public List<TResult> Errors { get; } = new List<TResult>();
        public List<TResult> Warnings { get; } = new List<TResult>();

        public abstract void Validate();

        protected void AddError(TResult result) => Errors.Add(result);

        protected void AddWarning(TResult result) => Warnings.Add(result);
    }
}
