/*
 * Checks a bridge movement's seatings by running a fixed series of rule checks from the
 * MovementValidator base against the instance. A movement with no seatings gets a NoSeatings
 * warning and is not checked further. The Seatings scope stops before the meeting and wait-table
 * checks. Any exception is logged and then rethrown.
 */
using BellaLin.Framework.Net5.Interfaces;
using BellaLin.Framework.Net5.Logging;
using BellaLin.Framework.Net5.Validation;
using DomainTypes;

namespace BellaLin.Bridge.Net5.Validation
{
	/// <summary>
	/// Validates if a movement (continent) is a combi movement.
	/// </summary>
	public class CombiMovementValidator : MovementValidator
    {
	    /// <summary>
	    /// One static logger is shared by all instances of this validator.
	    /// </summary>
	    private static ILoggingService Logger = LoggingProvider.GetClassLogger(typeof(CombiMovementValidator));
	    
	    public CombiMovementValidator(BridgeMovement instance, ValidationScope scope)
		    : base(instance, scope)
        {
            
        }

		public override void Validate()
		{
            try
            {

	            // Returning after the warning keeps the checks below from running on an empty
	            // seating list.
	            if (Instance.GetSeatingsList().Count == 0)
	            {
		            AddWarning(new MovementValidationResult("No seatings were loaded for this movement, so no check can be performed.",
			            MovementValidationError.NoSeatings));
		            return;
	            }
	            
                ContestantOncePerRound(Instance);
                ContestantOncePerBoardgroup(Instance);
                SeatingForEveryRoundAndTable(Instance);

                SeatingValuesAreInRange(Instance);
                ContestantsHaveBoardgroups(Instance);
                
                BoardgroupHasContestants(Instance);
                
                DifferentContestantsOnTable(Instance);
                
                // The seating-only scope skips the two checks below.
                if (Scope == ValidationScope.Seatings)
                    return;
                
                ContestantsMeetOnce(Instance);
                ContestantsHaveNoWaittable(Instance);
            }
            catch (System.Exception ex)
            {
	            Logger.Error(ex);
                // A bare throw rethrows the original exception with its stack trace intact after
                // logging.
                throw;
            }
        }
	}
}
