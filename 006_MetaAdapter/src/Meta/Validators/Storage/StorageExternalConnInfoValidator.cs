/*
 * Validates external storage connection settings. For the Azure Blob and Google storage types, the
 * AzureConnInfo property is checked with AzureConnInfoValidator. Other storage types get no rules.
 */
using System.Linq.Expressions;
using FluentValidation;
using Meta.ConnInfos;
using Meta.FileStorage;
using Meta.Validators.DbConnInfo;

namespace Meta.Validators.Storage;

public class StorageExternalConnInfoValidator : AbstractValidator<StorageExternalConnInfo>
{
    public StorageExternalConnInfoValidator()
    {
        When(
            it => it.StorageType is StorageType.AzureBlobStorage or StorageType.GoogleStorage,
            () =>
            {
                // The property lambda is built from the getter's MethodInfo. This way RuleFor
                // still receives a member expression and reports the property by the name
                // AzureConnInfo.
                var param = Expression.Parameter(typeof(StorageExternalConnInfo));
                RuleFor(Expression.Lambda<Func<StorageExternalConnInfo, AzureConnInfo>>(
                        Expression.Property(param, typeof(StorageExternalConnInfo).GetMethod("get_AzureConnInfo")!),
                        param
                    ))
                    .SetValidator(new AzureConnInfoValidator());
            }
        );
    }
}
