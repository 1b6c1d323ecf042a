# make test: builds the native stand-ins and every project, then runs every test under Xvfb and Mono.
NUGET_PACKAGES ?= $(HOME)/.nuget/packages
XUNIT = $(NUGET_PACKAGES)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
export MONO_IOMAP = all

build:
	$(MAKE) -C stubs/native
	dotnet build Enterprise.sln

test: build
	xvfb-run -a mono $(XUNIT) $(wildcard tests/*/bin/Debug/net48/*.Tests.dll) -noshadow -parallel none

.PHONY: build test
