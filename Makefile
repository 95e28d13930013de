# Builds the add-in, its stand-ins and the tests into build/, runs the tests, starts the host.
XUNIT := $(HOME)/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
export MONO_IOMAP := all
export LD_LIBRARY_PATH := $(CURDIR)/build

build:
	$(MAKE) -C stubs/native
	dotnet build tests/FentaNor.Tests.vbproj -v q -nologo

test: build
	xvfb-run -a -e /dev/stderr mono $(XUNIT) build/FentaNor.Tests.dll -parallel none -noshadow -noappdomain

run: build
	cp -rn sample build/
	mono build/ArcMap.exe build/sample/survey.mxd

.PHONY: build test run
