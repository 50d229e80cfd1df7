/*
 * Registers the AutoMapper map from LicenseInformation to LicenseInformationViewModel, copying
 * same-named members.
 */
using AutoMapper;
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.Contracts.View;
using System;

namespace SolroTo.Licensing.Client.Contracts
{
    public static class TypeMappingsViewModel
    {
        public static void AddMappings(IMapperConfigurationExpression config)
        {
            config.CreateMap<LicenseInformation, LicenseInformationViewModel>()
                .ForMember(dto => dto.Version,
                           option =>
                           {
                               // "2.1.0" becomes Version 2.1.0; null or malformed text makes
                               // Version.Parse throw.
                               option.MapFrom(viewModel => Version.Parse(viewModel.Version));
                           })
                .AfterMap((dto, viewModel) => { viewModel.CurrentServerVersion = viewModel.Version; });

        }
    }
}
