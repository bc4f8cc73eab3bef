/*
 * Common base for Bridgemate settings; it adds nothing beyond IValidatableObject's Validate
 * method.
 */
using System.ComponentModel.DataAnnotations;
using System.Diagnostics.CodeAnalysis;
using BellaLin.Bridge.Net5.Domain;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

public interface IBridgemateSettings : IValidatableObject
{
}
